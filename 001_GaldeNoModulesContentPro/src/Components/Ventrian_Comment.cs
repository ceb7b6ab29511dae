/*
 * Maps a comment row of the DnnForge_NewsArticles_Comment table, tied to an article by ArticleID,
 * with author, date, text, remote address and approval fields. CommentID is auto-incremented, and
 * results are cacheable for 20 minutes.
 */
using System;
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {

[TableName("DnnForge_NewsArticles_Comment")]
[PrimaryKey("CommentID", AutoIncrement = true)]
[Cacheable("DnnForge_NewsArticles_CommentID", CacheItemPriority.Normal, 20)]
    public class Ventrian_Comment {
 
 public int CommentID {get; set;}
 public int ArticleID {get; set;}
 public int UserID {get; set;}
 public DateTime CreatedDate {get; set;}
 public string Comment {get; set;}
 public string RemoteAddress {get; set;}
 public int Type {get; set;}
 public bool NotifyMe {get; set;}
 public bool isApproved {get; set;}
 public int approvedBy {get; set;}
    }
}
