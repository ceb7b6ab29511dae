/*
 * Three plain data shapes for a content archive. Archive holds one row of year, month name and
 * count. ArchiveYear groups a list of ArchiveMonth entries, each a month name with its count. All
 * three carry the content table's mapping attributes.
 */
using System.Collections.Generic;
using DotNetNuke.ComponentModel.DataAnnotations;
using System.Web.Caching;

namespace galdeno.Modules.ContentPro.Components {
[TableName("ContentPro_Content")]
[PrimaryKey("ContentID", AutoIncrement = true)]
[Cacheable("ContentPro_ContentId", CacheItemPriority.Normal, 20)]
  public class Archive {

     public int ArchiveYear{get; set;}   
     public string ArchiveMonth { get; set; }    
     public int Count { get; set; }   
    
    }


   [TableName("ContentPro_Content")]
[PrimaryKey("ContentID", AutoIncrement = true)]
[Cacheable("ContentPro_ContentId", CacheItemPriority.Normal, 20)]
  public class ArchiveYear {

     public int ArchiveYearID{get; set;}   
     public string ArchiveYearName { get; set; }
     /// <summary>
     /// Nothing here creates the list, so it stays null until a caller assigns it.
     /// </summary>
     public List<ArchiveMonth> MonthList { get; set; }
    }


     [TableName("ContentPro_Content")]
[PrimaryKey("ContentID", AutoIncrement = true)]
[Cacheable("ContentPro_ContentId", CacheItemPriority.Normal, 20)]
  public class ArchiveMonth {

     public string ArchiveMonthName { get; set; }
     public int Count { get; set; }
    }
}
