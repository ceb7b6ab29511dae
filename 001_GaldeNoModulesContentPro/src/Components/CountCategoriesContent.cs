/*
 * Result row for a per-category content count: category id, name, URL and item count, with the
 * content table's mapping attributes.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {
[TableName("ContentPro_Content")]
[PrimaryKey("ContentID", AutoIncrement = true)]
[Cacheable("ContentPro_ContentId", CacheItemPriority.Normal, 20)]
  public class CountCategoriesContent {

     public int CatID{get; set;}

     public string CatName{get; set;}

     public int Count{get; set;} 

     public string CatUrl { get; set; }    
    
    
    } 
}
