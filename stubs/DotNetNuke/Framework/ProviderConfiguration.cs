// Stand-in for DNN: the providers the site's web.config registers under
// <dotnetnuke><section><providers><add name="" type="Type, Assembly" setting="value" …/>.
using System;
using System.Collections.Generic;
using System.Web.Hosting;
using System.Xml;

namespace DotNetNuke.Framework.Providers
{
    public partial class ProviderConfiguration
    {
        /// <summary>One instance per registered provider of the section, with its other attributes as settings.</summary>
        public static List<KeyValuePair<object, Dictionary<string, string>>> GetProviders(string section)
        {
            var providers = new List<KeyValuePair<object, Dictionary<string, string>>>();
            string file = HostingEnvironment.MapPath("~/web.config");
            if (file == null) return providers;
            var doc = new XmlDocument();
            doc.Load(file);
            foreach (XmlElement add in doc.SelectNodes("/configuration/dotnetnuke/" + section + "/providers/add"))
            {
                var settings = new Dictionary<string, string>();
                foreach (XmlAttribute a in add.Attributes) settings[a.Name] = a.Value;
                providers.Add(new KeyValuePair<object, Dictionary<string, string>>(Activator.CreateInstance(Type.GetType(add.GetAttribute("type"), true)), settings));
            }
            return providers;
        }
    }
}
