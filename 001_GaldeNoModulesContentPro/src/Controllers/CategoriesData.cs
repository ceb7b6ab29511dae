/*
 * Data shape whose single data member carries a list of categories.
 */
namespace GaldeNo.Modules.ContentPro.Controllers
{
    using galdeno.Modules.ContentPro.Components;
    using System.Collections.Generic;

    public class CategoriesData
    {
        public List<Categories> data { get; set; }
    }
}
