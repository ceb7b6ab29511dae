/*
 * Holds a dynamically typed Content value and offers a lookup of a category by name, creating a
 * new CategoriesController on each call.
 */
using System.Web;
using System.Dynamic;

namespace galdeno.Modules.ContentPro.Components
{
    public class RazorModel
    {
        public dynamic Content { get; set; }
         public Categories GetCategoryByName(string categoryName)
        {
            CategoriesController cats = new CategoriesController();
            return cats.GetCategoryByName(categoryName);
        }
    }
}
