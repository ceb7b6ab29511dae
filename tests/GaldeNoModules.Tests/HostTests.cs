using Xunit;

namespace GaldeNoModules.Tests
{
    /// <summary>The host serves the site with ContentPro on Home, behind its licence check.</summary>
    public class HostTests
    {
        [Fact]
        public void HomeShowsContentProWithTheLicenceRefused()
        {
            var html = new Site().Get("/Default.aspx");
            Assert.Contains("ContentPro", html);
            Assert.Contains("not been licensed", html);
        }

        [Fact]
        public void AdministratorSignsInAndOpensTheAdminScreen()
        {
            var site = new Site().SignIn("admin", "admin123");
            Assert.Contains("Logout admin", site.Html);
            var html = site.Get("/Default.aspx?tabid=1&mid=1&ctl=Admin");
            Assert.Contains("ctr1_admin", html);
            Assert.DoesNotContain("Error loading", html);
        }
    }
}
