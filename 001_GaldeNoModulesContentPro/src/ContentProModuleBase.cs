using System;

namespace galdeno.Modules.ContentPro
{

    /// <summary>
    /// The ContentProModuleBase class serves as a base class for implementing content 
    /// presentation module functionality within the context of the ArticlePro system.
    /// It extends the PortalModuleBase class from DotNetNuke, providing additional features specific to content modules.
    /// </summary>
    public class ContentProModuleBase : DotNetNuke.Entities.Modules.PortalModuleBase
    {
        /// <summary>
        /// Gets the item id (article id) if supplied to the module, -1 if not supplied. 
        /// </summary>
        public int ItemId
        {
            get
            {
                // Reads the article id from the "tid" query string parameter; a missing parameter
                // gives -1.
                var itemId = Request.QueryString["tid"];
                if (itemId != null)
                {
                    // Convert.ToInt32 throws FormatException for a non-numeric value and
                    // OverflowException for one outside the Int32 range, so callers see an
                    // exception rather than -1.
                    return Convert.ToInt32(itemId);
                }
                return -1;
            }
        }
    }
}
