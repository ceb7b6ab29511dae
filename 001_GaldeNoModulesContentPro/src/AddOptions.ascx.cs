/*
 * Manages the options of one field, whose ID comes from the FieldID query value. Page_Init binds
 * the grid on every request and hides the editor panel. A row command stores the chosen row's key
 * in the hidden H_FieldID, which the delete, edit and save handlers then read. The Headlbl text
 * tells BAddFO_Click whether to create or update.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using DotNetNuke.Security;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Services.Localization;
using System.Xml.XPath;
using DotNetNuke.Common;
using galdeno.Modules.ContentPro.Components;
using DotNetNuke.Web.Client.ClientResourceManagement;
using HtmlAgilityPack;

namespace galdeno.Modules.ContentPro
{
    public partial class AddOptions : ContentProModuleBase
    {


        protected void Page_Init(object sender, EventArgs e)
        {
            //CRM Registers
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, ControlPath + "includes/bootstrap/css/bootstrap.min.css");
            ClientResourceManager.RegisterScript(this.Parent.Page, ControlPath + "includes/bootstrap/js/bootstrap.min.js");
            ClientResourceManager.RegisterScript(this.Parent.Page, ControlPath + "includes/DateTimePicker/jquery.datetimepicker.full.js");
            ClientResourceManager.RegisterScript(this.Parent.Page, ControlPath + "Scripts/moment.js");
            ClientResourceManager.RegisterStyleSheet(this.Parent.Page, ControlPath + "admin.css");

            // Convert.ToInt16 turns a missing FieldID into 0 and throws on text that is not a
            // number in the Int16 range.
            string FieldID = Request["FieldID"];
            FieldOptionsController fo = new FieldOptionsController();
            // The query runs once for the count and again for binding; with no options the grid
            // stays unbound and the label shows instead.
            if (fo.GetFieldOptionsByField(Convert.ToInt16(FieldID)).Count() != 0)
            {
                DGFieldOptions.DataSource = fo.GetFieldOptionsByField(Convert.ToInt16(FieldID));
                DGFieldOptions.DataBind();
            }
            else {
                NoResultslbl.Visible = true;
                NoResultslbl.Text = "No results";
            }
            // This also runs on postbacks, so the panel starts hidden each request until a later
            // handler shows it.
            pnlStepAdd.Visible = false;




        }

        protected void DGFieldOptions_DeleteCommand(object source, GridViewDeleteEventArgs e)
        {
            //Tenemos que borrar el registro, para ello tenemos que buscar el id de la fila seleccionaa
           
            FieldOptionsController fo = new FieldOptionsController();
            // The key comes from H_FieldID, set by ItemCommand, not from the event arguments.
            int iDField = Convert.ToInt32(H_FieldID.Value);
            FieldOptions efo = fo.GetFieldOptionsd(iDField);
            fo.DeleteFieldOptions(efo);

            string FieldID = Request["FieldID"];

           // Clears the grid, then binds the list reread after the delete, so the removed row no
           // longer shows.
           DGFieldOptions.DataSource = null;
            DGFieldOptions.DataBind();
            DGFieldOptions.DataSource = fo.GetFieldOptionsByField(Convert.ToInt16(FieldID));
            DGFieldOptions.DataBind();
        }

        protected void DGFieldOptions_DesignCommand(object source, GridViewEditEventArgs e)
        {
            FieldOptionsController fo = new FieldOptionsController();
         
            pnlStepAdd.Visible = true;
            Headlbl.Text = "Edit option";
            // Fills the text boxes from the option named by H_FieldID; the save handler reads the
            // same hidden value to update it.
            int iDField = Convert.ToInt32(H_FieldID.Value);
            FieldOptions efo = fo.GetFieldOptionsd(iDField);
            FOText.Text = efo.Text;
            FOValue.Text = efo.Value;


        }

        protected void DGFieldOptions_ItemCommand(object source, GridViewCommandEventArgs e)
        {
            // CommandArgument holds the row index: "2" picks DataKeys[2], and if that key is 15,
            // H_FieldID becomes "15". This must run before the delete and edit handlers, which
            // read that value.
            int ItemIndex = int.Parse(e.CommandArgument.ToString());
            Int32 FieldId = (Int32)DGFieldOptions.DataKeys[ItemIndex].Value;
                H_FieldID.Value = Convert.ToString(FieldId);
        }

        protected void DGFieldOptions_PageIndexChanged(object source, GridViewPageEventArgs e)
        {

        }

        protected void BExitTabID_Click(object sender, EventArgs e)
        {

            Response.Redirect(Globals.NavigateURL("Admin",new string[] { "mid=" +ModuleId.ToString() }));


        }

        protected void AddFieldOption_Click(object sender, EventArgs e)
        {
            pnlStepAdd.Visible = true;
            // Sets the "Add option" heading, which BAddFO_Click takes as the signal to create a
            // new record.
            FOText.Text = "";
            FOValue.Text = "";
            Headlbl.Text = "Add option";
        }

        protected void BCancel_Click(object sender, EventArgs e)
        {
            pnlStepAdd.Visible = false;
        }

        protected void BAddFO_Click(object sender, EventArgs e)
        {
            FieldOptionsController fo = new FieldOptionsController();
            string FieldID = Request["FieldID"];

          
            // The heading must match AddFieldOption_Click's text exactly; any other text leads to
            // an update.
            if (Headlbl.Text=="Add option")
            {//Option new

                FieldOptions eFO = new FieldOptions();
                eFO.FieldID = Convert.ToInt16(FieldID);
                eFO.Text = FOText.Text;
                eFO.Value = FOValue.Text;
                fo.CreateFieldOptions(eFO);
            }
            else 
            {//Option Edit

                int iDField = Convert.ToInt32(H_FieldID.Value);
                FieldOptions efo = fo.GetFieldOptionsd(iDField);
                efo.Text = FOText.Text;
                efo.Value = FOValue.Text;
                fo.UpdateFieldOptions(efo);
            }

               

            pnlStepAdd.Visible = false;
            SuccessAlert.Visible = true;
            // Rebinds with the fresh list so the new or edited option shows at once.
            DGFieldOptions.DataSource = null;
            DGFieldOptions.DataBind();
            DGFieldOptions.DataSource = fo.GetFieldOptionsByField(Convert.ToInt16(FieldID));
            DGFieldOptions.DataBind();
        }
    }
}
