/*
 * Maps a file row of DnnForge_NewsArticles_File to an article by ArticleID, with name, extension,
 * size, content type, folder, sort order, guid and title. FileID is auto-incremented.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {
[TableName("DnnForge_NewsArticles_File")]
[PrimaryKey("FileID", AutoIncrement = true)]
[Cacheable("DnnForge_NewsArticles_FileID", CacheItemPriority.Normal, 20)]
    public class Ventrian_File {
 
 public int FileID {get; set;}
 public int ArticleID {get; set;}
 public string FileName {get; set;}
 public string Extension {get; set;}
 public int Size {get; set;}
 public string ContentType {get; set;}
 public string Folder {get; set;}
 public int SortOrder {get; set;}
 public string FileGuid {get; set;}
 public string Title {get; set;}
    }
}
