/*
 * Maps a tag row of DnnForge_NewsArticles_Tag, scoped by ModuleID, holding Name, NameLowered and
 * Usages, with an auto-incremented TagID.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {
[TableName("DnnForge_NewsArticles_Tag")]
[PrimaryKey("TagID", AutoIncrement = true)]
[Cacheable("DnnForge_NewsArticles_tagID", CacheItemPriority.Normal, 20)]
    public class Ventrian_Tag 
{
 
 public int TagID {get; set;}
 public int ModuleID {get; set;}
 public string Name {get; set;}
 public string NameLowered {get; set;}
 public string Usages {get; set;}
}
}
