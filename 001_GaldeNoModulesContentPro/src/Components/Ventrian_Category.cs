/*
 * Maps a row of the DnnForge_NewsArticles_Category table onto a category with module, name, image,
 * parent, sort order, security settings and page meta fields. CategoryID is auto-incremented, and
 * results are cacheable for 20 minutes.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {
[TableName("DnnForge_NewsArticles_Category")]
[PrimaryKey("CategoryID", AutoIncrement = true)]
[Cacheable("DnnForge_NewsArticles_SettingCategoryID", CacheItemPriority.Normal, 20)]
    public class Ventrian_Category {
 
 public int CategoryID {get; set;}
 public int ModuleID {get; set;}
 public string Name {get; set;}
 public string Image {get; set;}
 public int ParentID {get; set;}
 public string Description {get; set;}
 public int SortOrder {get; set;}
 public bool InheritSecurity {get; set;}
 public int CategorySecurityType {get; set;}
 public string MetaTitle {get; set;}
 public string MetaDescription {get; set;}
 public string MetaKeywords {get; set;}

    }
}
