/*
 * Maps one row of the ContentPro_Categories table for the DNN data layer, keyed by an
 * auto-incremented CatID, with reads cached under one fixed key at normal priority and a timeout
 * of 20.
 */
using System;
using DotNetNuke.ComponentModel.DataAnnotations;

namespace galdeno.Modules.ContentPro.Components
{
    [TableName("ContentPro_Categories")]
    //setup the primary key for table
    [PrimaryKey("CatID", AutoIncrement = true)]
    //configure caching using PetaPoco
    [Cacheable("ContentPro_CategoriesCatId", System.Web.Caching.CacheItemPriority.Normal, 20)]
    public class Categories
    {
        public int CatID { get; set; }
        public string CatName { get; set; }
        public int ParentID { get; set; }
        public int FieldSetID { get; set; }
        public string CatDescription { get; set; }
        public Boolean IsTag { get; set; }
        public Boolean IsPublic { get; set; }
        public string CatUrl { get; set; }

        /// <summary>
        /// Exists only on the object: inserts and updates skip it, and a loaded row leaves it null.
        /// </summary>
        [IgnoreColumn]
        public string TagUrl { get; set; }
    }
}
