/*
 * Maps one row of the ContentPro_Comments table, keyed by an auto-incremented CommentID, with
 * results cacheable under ContentPro_CommentID for 20 minutes.
 */
using System;
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {

[TableName("ContentPro_Comments")]
[PrimaryKey("CommentID", AutoIncrement = true)]
[Cacheable("ContentPro_CommentID", CacheItemPriority.Normal, 20)]
  public class Comments {

     public int CommentID{get; set;}   
     public int ContentID{get; set;}    
     public int CreatedByUser {get; set;}    
     public string Comment{get; set;}    
     public DateTime CreatedOnDate {get; set;}    
     public string Title { get; set; }    
     public string Email {get; set;}    
     public string Website{get; set;}    
     public bool Approved{get; set;}    
     public string Author{get; set;}    
     /// <summary>
     /// Links a reply to another comment; CommentsController.GetRepliesByParent filters on it
     /// together with ContentID.
     /// </summary>
     public int ParentID{get; set;}    
     public string IP{get; set;}    
     public int LastModifiedByUser {get; set;}    
     public DateTime LastModifiedOnDate{get; set;}    
     /// <summary>
     /// Soft-delete flag: GetAllCommentsOrderedByDateNotDeleted skips rows where it is set, while
     /// the repository Delete removes the row itself.
     /// </summary>
     public bool IsDeleted {get; set;}    
    
    
    }
}
