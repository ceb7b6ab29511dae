/*
 * Maps an image row of DnnForge_NewsArticles_Image to an article by ArticleID, holding file name,
 * extension, size, width, height, content type, folder, sort order, guid, title and description.
 * ImageID is auto-incremented, and rows are cacheable for 20 minutes.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {
[TableName("DnnForge_NewsArticles_Image")]
[PrimaryKey("ImageID", AutoIncrement = true)]
[Cacheable("DnnForge_NewsArticles_ImageID", CacheItemPriority.Normal, 20)]
    public class Ventrian_Image {
 
 public int ImageID {get; set;}
 public int ArticleID {get; set;}
 public string FileName {get; set;}
 public string Extension {get; set;}
 public int Size {get; set;}
 public int Width {get; set;}
 public int Height {get; set;}
 public string ContentType {get; set;}
 public string Folder {get; set;}
 public int SortOrder {get; set;}
 public string ImageGuid {get; set;}
 public string Title {get; set;}
 public string Description {get; set;}
    }
}
