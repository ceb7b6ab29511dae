/*
 * Static fields shared by every request in the application domain.
 */
namespace galdeno.Modules.ContentPro
{
    public static class MyGlobals
    {
        public static int FSet = 0;
        public static int Img = 0;
        public static string File = "";
    }
}
