/*
 * Creates a pair of Razor templates, one list and one detail, for a field set from text files
 * under DesktopModules/ContentPro/DefaultTemplates. ImportTemplate picks the source files and name
 * prefixes from the mode and stores each template through TemplatesController. It then calls
 * CreateTemplateFile to write the same content as a .cshtml file in ContentProTemplates under the
 * current portal's home directory. Both methods use HttpContext.Current and the current portal
 * settings, so they need a current HTTP request.
 */
using System;
using System.Collections.Generic;
using DotNetNuke.Framework.Providers;
using System.IO;
using System.Web;
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Data.SqlClient;
using DotNetNuke.Entities.Content;
using DotNetNuke.Entities.Content.Common;
using DotNetNuke.Security.Roles;
using DotNetNuke.Services.Scheduling;
using DotNetNuke.Entities.Users;
using DotNetNuke.Entities.Users.Membership;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Host;
using System.Text.RegularExpressions;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components
{
    public static partial class ImportHelper
    {
        /// <summary>
        /// Imports default template
        /// </summary>
        /// <param name="Mode">Default/Ventrian/DNN Articles/WordPress</param>
        /// <param name="FSetID">FieldSetID</param>
        public static void ImportTemplate(string Mode, int FSetID, UserInfo UserInfo)
        {
            // Errors such as a missing source file or a null Mode are caught below; a list
            // template already saved stays in place if the detail step then fails.
            try
            {
                string contentDetail = "";
                string contentList = "";
                string lname = "";
                string dname = "";
                // Mode is lower-cased before it is compared with the two fixed names, so any other
                // value, including an empty one, falls through to the Ventrian files.
                if (Mode.ToLower() == "dnn articles")
                {
                    lname = "DNNArticlesList";
                    dname = "DNNArticlesDetail";

                    // This mode reads the same WordPress.txt and WordPressList.txt sources as the
                    // wordpress branch, and only the name prefixes differ.
                    StreamReader sr = File.OpenText(HttpContext.Current.Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\WordPress.txt");
                    contentDetail = sr.ReadToEnd();
                    sr.Close();

                    StreamReader srl = File.OpenText(HttpContext.Current.Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\WordPressList.txt");
                    contentList = srl.ReadToEnd();
                    srl.Close();
                }
                else if (Mode.ToLower() == "wordpress")
                {
                    lname = "WordPressList";
                    dname = "WordPressDetail";

                    StreamReader sr = File.OpenText(HttpContext.Current.Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\WordPress.txt");
                    contentDetail = sr.ReadToEnd();
                    sr.Close();

                    StreamReader srl = File.OpenText(HttpContext.Current.Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\WordPressList.txt");
                    contentList = srl.ReadToEnd();
                    srl.Close();
                }
                else
                {
                    // Spaces become hyphens, so Mode "My Mode" gives lname "My-Mode-List" and
                    // dname "My-Mode-Detail".
                    lname = Mode.Replace(" ", "-") + "-List";
                    dname = Mode.Replace(" ", "-") + "-Detail";

                    StreamReader sr = File.OpenText(HttpContext.Current.Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\Ventrian.txt");
                    contentDetail = sr.ReadToEnd();
                    sr.Close();

                    StreamReader srl = File.OpenText(HttpContext.Current.Server.MapPath("~") + "\\DesktopModules\\ContentPro\\DefaultTemplates\\VentrianList.txt");
                    contentList = srl.ReadToEnd();
                    srl.Close();
                }

                string content = contentList;
                FieldSetController fsController = new FieldSetController();
                TemplatesController tempController = new TemplatesController();

                FieldSet fSet = fsController.GetFieldSetByID(FSetID);

                Templates listTemplate = new Templates();
                listTemplate.FieldSetID = FSetID;
                // Joins the prefix, the field set name with hyphens for spaces, and a trailing
                // -List: lname "Ventrian-List" with field set "News Items" yields
                // "Ventrian-List-News-Items-List".
                listTemplate.TemplateName = lname + "-" + fSet.FieldSetName.Replace(" ", "-") + "-List";
                listTemplate.TemplateContent = content;
                listTemplate.CreatedByUser = UserInfo.UserID;
                listTemplate.LastModifiedByUser = UserInfo.UserID;
                listTemplate.CreatedDT = DateTime.Now;
                listTemplate.LastModifiedDT = DateTime.Now;
                listTemplate.TemplateTypeID = TemplateTypes.List;
                tempController.CreateTemplate(listTemplate);

                // create files as well
                CreateTemplateFile(listTemplate.TemplateName, content);

                // Every branch above sets dname to a non-empty value, so a detail template is
                // created in each mode.
                if (dname != "")
                {
                    content = contentDetail;
                    Templates detailTemplate = new Templates();
                    detailTemplate.FieldSetID = FSetID;
                    // The detail name has no suffix after the field set name, for example
                    // "Ventrian-Detail-News-Items".
                    detailTemplate.TemplateName = dname + "-" + fSet.FieldSetName.Replace(" ", "-");
                    detailTemplate.TemplateContent = content;
                    detailTemplate.CreatedByUser = UserInfo.UserID;
                    detailTemplate.LastModifiedByUser = UserInfo.UserID;
                    detailTemplate.CreatedDT = DateTime.Now;
                    detailTemplate.LastModifiedDT = DateTime.Now;
                    detailTemplate.TemplateTypeID = TemplateTypes.Details;
                    tempController.CreateTemplate(detailTemplate);

                    // create files as well
                    CreateTemplateFile(detailTemplate.TemplateName, content);
                }
            }
            catch (Exception exc)
            {
                // The exception goes to DNN's module exception handling with a null module and is
                // not rethrown here.
                DotNetNuke.Services.Exceptions.Exceptions.ProcessModuleLoadException((DotNetNuke.Entities.Modules.PortalModuleBase)null, exc);
            }
        }

        /// <summary>
        /// Creates the file using template contesn
        /// </summary>
        public static string CreateTemplateFile(string name, string contents)
        {
            // HomeDirectory is the portal's virtual home path, which is combined with the template
            // folder and mapped to disk below.
            string PortalHomePath = DotNetNuke.Entities.Portals.PortalController.GetCurrentPortalSettings().HomeDirectory;
            string defFilePath = @"ContentProTemplates/";
            // Names take the Razor partial form, so "Ventrian-List-News-Items-List" becomes
            // "_Ventrian-List-News-Items-List.cshtml", and a name that already starts with an
            // underscore keeps it.
            if (!name.StartsWith("_"))
            {
                name = "_" + name;
            }
            // The extension test is case-sensitive, so "x.CSHTML" becomes "x.CSHTML.cshtml".
            if (System.IO.Path.GetExtension(name) != ".cshtml")
            {
                name = name + ".cshtml";
            }
            // Strips ?, :, /, *, ", <, > and | from the name; the backslash is not in this set.
            string fileName = System.Text.RegularExpressions.Regex.Replace(name, @"[?:\/*""<>|]", "");
            string finalPath = System.IO.Path.Combine(PortalHomePath, defFilePath);
            // Creates the ContentProTemplates folder if needed and does nothing when it already
            // exists.
            System.IO.Directory.CreateDirectory(HttpContext.Current.Server.MapPath(finalPath));
            finalPath = System.IO.Path.Combine(finalPath, fileName);
            string path = HttpContext.Current.Server.MapPath(finalPath);
            // An existing file is left untouched, so a repeat import under the same name keeps the
            // old file contents and still returns the same name.
            if (!System.IO.File.Exists(path))
            {
                StreamWriter sw = new StreamWriter(File.Create(path));
                sw.Write(contents);
                sw.Flush();
                sw.Close();
            }
            // Only the cleaned file name is returned, not the virtual or physical path.
            return fileName;
        }
    }
}
