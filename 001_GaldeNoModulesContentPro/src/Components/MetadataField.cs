/*
 * Link row in ContentPro_MetadataFields that joins a metadata entry to a field by their ids, keyed
 * by an auto-incremented FieldMetadataID.
 */
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {
[TableName("ContentPro_MetadataFields")]
[PrimaryKey("FieldMetadataID", AutoIncrement = true)]
[Cacheable("ContentPro_MetadataFields", CacheItemPriority.Normal, 20)]
  public class MetadataField {

     public int FieldMetadataID{get; set;}   
     public int MetadataID{get; set;}    
     public int FieldID{get; set;}  
    
    }
}
