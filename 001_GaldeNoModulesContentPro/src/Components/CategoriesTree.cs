/*
 * Holds one row of the flattened category tree; LoadDD reads LEVEL as the depth for the dash
 * prefix and binds CatName and CatID to the parent list.
 */
#region

using DotNetNuke.Common.Utilities;
using DotNetNuke.Data;
using DotNetNuke.Security.Membership;
using DotNetNuke.Services.Mail;

#endregion
namespace galdeno.Modules.ContentPro.Components
{
    #region Categories

    // This is used for the TreeView Structure
    public class CategoriesTree
    {
        public int CatID { get; set; }

        public string CatName { get; set; }

        public int ParentID { get; set; }

        public int LEVEL { get; set; }

        public string Sort { get; set; }

        public int root
        {
            get;
            set;
        }
    }
    #endregion
}
