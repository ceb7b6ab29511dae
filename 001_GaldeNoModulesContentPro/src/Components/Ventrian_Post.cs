/*
 * Maps an article row of DnnForge_NewsArticles_Article with authoring, approval, scheduling,
 * display, counter and meta fields. ArticleID is auto-incremented, and rows are cacheable for 20
 * minutes under the article key. The File, Image, Page and Comment row types point back to it
 * through ArticleID.
 */
using System;
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {

[TableName("DnnForge_NewsArticles_Article")]
[PrimaryKey("ArticleID", AutoIncrement = true)]
[Cacheable("DnnForge_NewsArticles_ArticleID", CacheItemPriority.Normal, 20)]
    public class Ventrian_Post {
 
 public int ArticleID {get; set;}
 public int AuthorID {get; set;}
 public int ApproverID {get; set;}
 public DateTime CreatedDate {get; set;}
 public DateTime LastUpdate {get; set;}
 public int LastUpdateID {get; set;}
 public string Title {get; set;}
 public bool IsApproved {get; set;}
 public int NumberOfViews {get; set;}
 public bool IsDraft {get; set;}
 public DateTime StartDate {get; set;}
 public DateTime EndDate {get; set;}
 public int ModuleID {get; set;}
 public string ImageUrl {get; set;}
 public bool IsFeatured {get; set;}
 public string URL {get; set;}
 public int IsSecure {get; set;}
 public bool IsNewWindow {get; set;}
 public string Summary {get; set;}
 /// <summary>
 /// CommentCount, PageCount and ImageCount are stored on the article row itself, separate from the
 /// related Comment, Page and Image rows.
 /// </summary>
 public int CommentCount {get; set;}
 public int PageCount {get; set;}
 public string Rating {get; set;}
 public int RatingCount {get; set;}
 public string MetaTitle {get; set;}
 public string MetaDescription {get; set;}
 public string MetaKeywords {get; set;}
 public string PageHeadText {get; set;}
 public string ShortUrl {get; set;}
 public string RssGuid {get; set;}
 public int ImageCount {get; set;}
 public string FileCount {get; set;}
    }

}
