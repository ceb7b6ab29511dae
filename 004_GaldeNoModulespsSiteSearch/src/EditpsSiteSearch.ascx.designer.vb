Partial Public Class EditpsSiteSearch

    '''<summary>
    '''pnlAdmin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
Protected WithEvents pnlAdmin As Global.System.Web.UI.WebControls.Panel

'''<summary>
'''lblURL control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
    Protected WithEvents lblURL As Global.DotNetNuke.UI.UserControls.LabelControl

    '''<summary>
    '''tbxURL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
Protected WithEvents tbxURL As Global.System.Web.UI.WebControls.TextBox

'''<summary>
'''valURL control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents valURL As Global.System.Web.UI.WebControls.RequiredFieldValidator

'''<summary>
'''valValidURL control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents valValidURL As Global.System.Web.UI.WebControls.RegularExpressionValidator

'''<summary>
'''lblEnableSpidering control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents lblEnableSpidering As Global.DotNetNuke.UI.UserControls.LabelControl

'''<summary>
'''cbxEnableSpidering control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents cbxEnableSpidering As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cmdUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.LinkButton

'''<summary>
'''cmdCancel control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.LinkButton

'''<summary>
'''cmdDelete control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.LinkButton


    '''<summary>
    '''ctlAudit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
Protected WithEvents ctlAudit As Global.DotNetNuke.UI.UserControls.ModuleAuditControl

'''<summary>
'''pnlSearchControl control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents pnlSearchControl As Global.System.Web.UI.WebControls.Panel

'''<summary>
'''pnlSearchResults control.
'''</summary>
'''<remarks>
'''Auto-generated field.
'''To modify move field declaration from designer file to code-behind file.
'''</remarks>
Protected WithEvents pnlSearchResults As Global.System.Web.UI.WebControls.Panel
End Class
