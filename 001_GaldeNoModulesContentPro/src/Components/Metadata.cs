/*
 * Maps a row of ContentPro_Metadatas: an auto-incremented MetadataID and a Name, cacheable for 20
 * minutes.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {
[TableName("ContentPro_Metadatas")]
[PrimaryKey("MetadataID", AutoIncrement = true)]
[Cacheable("ContentPro_Metadatas", CacheItemPriority.Normal, 20)]
  public class Metadata {

     public int MetadataID{get; set;}   
     public string Name{get; set;}   
    
    }
}
