/*
 * Plain holder for a tweet's url, author_name and html strings, with no mapping attributes.
 */
using DotNetNuke.Common.Utilities;
using DotNetNuke.Data;
using DotNetNuke.Security.Membership;
using DotNetNuke.Services.Mail;


namespace galdeno.Modules.ContentPro.Components
{
    public class Tweet
    {
        public string url { get; set; }

        public string author_name { get; set; }

        public string html { get; set; }

    }

}
