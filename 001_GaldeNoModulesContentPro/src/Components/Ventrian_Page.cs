/*
 * Maps one page of an article from DnnForge_NewsArticles_Page: title, text and SortOrder, linked
 * by ArticleID, with an auto-incremented PageID.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {
[TableName("DnnForge_NewsArticles_Page")]
[PrimaryKey("PageID", AutoIncrement = true)]
[Cacheable("DnnForge_NewsArticles_PageID", CacheItemPriority.Normal, 20)]
    public class Ventrian_Page {
 
 public int PageID {get; set;}
 public int ArticleID {get; set;}
 public string Title {get; set;}
 public string PageText {get; set;}
 public int SortOrder {get; set;}
    }
}
