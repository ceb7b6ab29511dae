// Stand-in for DNN: the host's plain access to its MariaDB database (not a DNN type).
// The connection string is the SITE_SQL environment variable where it is set, else web.config's
// "SiteSqlServer", else the default database `dnn` on this machine.
using System;
using System.Collections.Generic;
using System.Configuration;
using MySqlConnector;

namespace DotNetNuke.Host
{
    public static class HostDb
    {
        public static string ConnectionString
        {
            get
            {
                var cs = ConfigurationManager.ConnectionStrings["SiteSqlServer"];
                return Environment.GetEnvironmentVariable("SITE_SQL") ?? (cs != null ? cs.ConnectionString
                    : "Server=127.0.0.1;Port=3306;Database=dnn;User ID=dnn;Password=dnn;AllowUserVariables=true");
            }
        }

        public static MySqlConnection Open()
        {
            var con = new MySqlConnection(ConnectionString);
            con.Open();
            return con;
        }

        public static MySqlCommand Command(MySqlConnection con, string sql, object[] args)
        {
            var cmd = new MySqlCommand(sql, con);
            for (int i = 0; i < args.Length; i++)
                cmd.Parameters.AddWithValue("@" + i, args[i] ?? DBNull.Value);
            return cmd;
        }

        /// <summary>Rows as name/value maps; @0, @1 … take the arguments.</summary>
        public static List<Dictionary<string, object>> Query(string sql, params object[] args)
        {
            var rows = new List<Dictionary<string, object>>();
            using (var con = Open())
            using (var rd = Command(con, sql, args).ExecuteReader())
                while (rd.Read())
                {
                    var row = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                    for (int i = 0; i < rd.FieldCount; i++)
                        row[rd.GetName(i)] = rd.IsDBNull(i) ? null : rd.GetValue(i);
                    rows.Add(row);
                }
            return rows;
        }

        public static object Scalar(string sql, params object[] args)
        {
            using (var con = Open())
            {
                var v = Command(con, sql, args).ExecuteScalar();
                return v == DBNull.Value ? null : v;
            }
        }

        /// <summary>Runs a statement; returns the new identity for an INSERT, else the rows touched.</summary>
        public static long Execute(string sql, params object[] args)
        {
            using (var con = Open())
            {
                var cmd = Command(con, sql, args);
                int n = cmd.ExecuteNonQuery();
                return cmd.LastInsertedId > 0 ? cmd.LastInsertedId : n;
            }
        }
    }
}
