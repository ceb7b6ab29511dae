// Stand-in for DNN: small readers for HostDb rows (not a DNN type).
using System;
using System.Collections;
using System.Collections.Generic;

namespace DotNetNuke.Host
{
    internal static class Rows
    {
        public static int Int(this Dictionary<string, object> r, string k)
        {
            object v; return r.TryGetValue(k, out v) && v != null ? Convert.ToInt32(v) : -1;
        }
        public static bool Bool(this Dictionary<string, object> r, string k)
        {
            object v; return r.TryGetValue(k, out v) && v != null && Convert.ToBoolean(v);
        }
        public static string Str(this Dictionary<string, object> r, string k)
        {
            object v; return r.TryGetValue(k, out v) && v != null ? Convert.ToString(v) : "";
        }

        /// <summary>Name/value rows of a settings table as a Hashtable.</summary>
        public static Hashtable Settings(string table, string keyColumn, int id)
        {
            Hashtable h = new Hashtable();
            foreach (var r in HostDb.Query("SELECT SettingName, SettingValue FROM " + table + " WHERE " + keyColumn + " = @0", id))
                h[r.Str("SettingName")] = r.Str("SettingValue");
            return h;
        }

        public static void SaveSetting(string table, string keyColumn, int id, string name, string value)
        {
            HostDb.Execute("INSERT INTO " + table + " (" + keyColumn + ", SettingName, SettingValue) VALUES (@0, @1, @2) " +
                           "ON DUPLICATE KEY UPDATE SettingValue = @2", id, name, value);
        }
    }
}
