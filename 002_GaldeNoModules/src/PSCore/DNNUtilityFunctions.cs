/*
 * Reads the major and minor parts of the version of the assembly that holds
 * DotNetNuke.Common.Globals and folds them into one double. The result is cached for 24 hours
 * under a fixed key, so only the first call after the cache entry is empty or expires uses
 * reflection.
 */
using System.Data.SqlTypes;
using System.Globalization;
using System.Web;
using DotNetNuke.Common;
using DotNetNuke.Security.Roles;
using DotNetNuke.Services.Localization;

namespace GaldeNo.Modules.PSCore
{
    public class DNNUtilityFunctions
    {
        /// <summary>
        /// Gets the DNN version as major + minor / 100 (9.4 gives 9.04, 9.10 gives 9.1), so a later version compares higher.
        /// </summary>
        /// <returns>The DNN major.minor version.</returns>
        public static double GetDNNVersion()
        {
            double dnnVersion = 0;
            string cacheKey = "psDNNVersion";
            object cache = DotNetNuke.Common.Utilities.DataCache.GetCache(cacheKey);
            if (cache == null)
            {
                System.Version dnnAssemblyVersion = System.Reflection.Assembly.GetAssembly(typeof(DotNetNuke.Common.Globals)).GetName().Version;
                // Dividing by 100.0 forces floating-point division. With integer division, 9 + 4 /
                // 100 would give 9 instead of 9.04.
                dnnVersion = dnnAssemblyVersion.Major + dnnAssemblyVersion.Minor / 100.0;
                DotNetNuke.Common.Utilities.DataCache.SetCache(cacheKey, dnnVersion, System.TimeSpan.FromHours(24));
            }
            else
            {
                // The cached object is the boxed double written by the other branch, so the
                // conversion gets the number back without any parsing.
                dnnVersion = System.Convert.ToDouble(cache);
            }
            return dnnVersion;
        }
    }
}
