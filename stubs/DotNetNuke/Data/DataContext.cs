// Stand-in for DNN's data layer (DataContext / IRepository over PetaPoco), running on MariaDB
// through MySqlConnector with the host's connection string (DotNetNuke.Host.HostDb).
// Conditions are PetaPoco-style fragments ("WHERE … @0", "ORDER BY …" or a bare condition).
// A stored procedure runs as CALL name(@0, …): arguments go by position, a SqlParameter gives its
// value, a one-column DataTable (a table-valued parameter) goes as a comma-separated list, and
// parameters the caller leaves out are passed as NULL (SQL Server's parameter defaults).
// [Cacheable] and [Scope] change no result here: every read goes to the database.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using DotNetNuke.ComponentModel.DataAnnotations;
using DotNetNuke.Data.PetaPoco;
using DotNetNuke.Host;
using MySqlConnector;

namespace DotNetNuke.Data
{
    public partial class DataContext
    {
        public static IDataContext Instance() { return new PetaPocoDataContext(); }
    }

    public partial interface IDataContext : IDisposable
    {
        IRepository<T> GetRepository<T>() where T : class;
        IEnumerable<T> ExecuteQuery<T>(CommandType type, string sql, params object[] args);
        T ExecuteScalar<T>(CommandType type, string sql, params object[] args);
    }

    public partial interface IRepository<T> where T : class
    {
        IEnumerable<T> Find(string sqlCondition, params object[] args);
        IEnumerable<T> Get();
        T GetById<TProperty>(TProperty id);
        void Insert(T item);
        void Update(T item);
        void Delete(T item);
        void Delete(string sqlCondition, params object[] args);
    }

    /// <summary>MariaDB needs no owner or prefix before an object's name.</summary>
    public partial class DataProvider
    {
        static readonly DataProvider instance = new DataProvider();
        public static DataProvider Instance() { return instance; }
        /// <summary>
        /// Both are fixed empty here; DNN reads the owner and the object qualifier from its data
        /// provider settings in web.config.
        /// </summary>
        public string DatabaseOwner { get { return ""; } }
        public string ObjectQualifier { get { return ""; } }
    }
}

namespace DotNetNuke.Data.PetaPoco
{
    public partial class PetaPocoDataContext : IDataContext
    {
        static readonly ConcurrentDictionary<string, int> procArity = new ConcurrentDictionary<string, int>();

        public IRepository<T> GetRepository<T>() where T : class { return new PetaPocoRepository<T>(); }

        public IEnumerable<T> ExecuteQuery<T>(CommandType type, string sql, params object[] args)
        {
            using (var con = HostDb.Open())
            using (var rd = Command(con, type, sql, args).ExecuteReader())
                return PocoMap.Fill<T>(rd);
        }

        public T ExecuteScalar<T>(CommandType type, string sql, params object[] args)
        {
            using (var con = HostDb.Open())
                return (T)PocoMap.To(Command(con, type, sql, args).ExecuteScalar(), typeof(T));
        }

        /// <summary>
        /// Nothing to release: each call opens and closes its own connection, unlike DNN's context,
        /// which holds one PetaPoco database until it is disposed.
        /// </summary>
        public void Dispose() { }

        static MySqlCommand Command(MySqlConnection con, CommandType type, string sql, object[] args)
        {
            var values = (args ?? new object[0]).Select(ValueOf).ToList();
            if (type == CommandType.StoredProcedure)
            {
                int n = procArity.GetOrAdd(sql, name => Convert.ToInt32(HostDb.Command(con,
                    "SELECT COUNT(*) FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @0 AND ROUTINE_TYPE = 'PROCEDURE'",
                    new object[] { name }).ExecuteScalar()));
                while (values.Count < n) values.Add(null);
                sql = "CALL " + sql + "(" + string.Join(", ", values.Select((v, i) => "@" + i)) + ")";
            }
            return HostDb.Command(con, sql, values.ToArray());
        }

        static object ValueOf(object arg)
        {
            var p = arg as DbParameter;
            if (p == null) return arg;
            var table = p.Value as DataTable;
            if (table == null) return p.Value;
            return string.Join(",", table.Rows.Cast<DataRow>().Select(r => Convert.ToString(r[0], CultureInfo.InvariantCulture)));
        }
    }

    public partial class PetaPocoRepository<T> : IRepository<T> where T : class
    {
        static readonly PocoMap map = PocoMap.For(typeof(T));
        static readonly Regex clause = new Regex(@"^\s*(WHERE|ORDER\s+BY)\b", RegexOptions.IgnoreCase);

        public IEnumerable<T> Find(string sqlCondition, params object[] args) { return Select(sqlCondition, args); }

        public IEnumerable<T> Get() { return Select(""); }

        public T GetById<TProperty>(TProperty id) { return Select("WHERE `" + map.Key.Column + "` = @0", id).FirstOrDefault(); }

        public void Insert(T item)
        {
            var cols = map.Columns.Where(c => !(map.AutoIncrement && c == map.Key)).ToList();
            using (var con = HostDb.Open())
            {
                var cmd = HostDb.Command(con, "INSERT INTO `" + map.Table + "` (" + string.Join(", ", cols.Select(c => "`" + c.Column + "`"))
                    + ") VALUES (" + string.Join(", ", cols.Select((c, i) => "@" + i)) + ")", cols.Select(c => c.Property.GetValue(item)).ToArray());
                cmd.ExecuteNonQuery();
                if (map.AutoIncrement) map.Key.Property.SetValue(item, PocoMap.To(cmd.LastInsertedId, map.Key.Property.PropertyType));
            }
        }

        public void Update(T item)
        {
            var cols = map.Columns.Where(c => c != map.Key).ToList();
            var args = cols.Select(c => c.Property.GetValue(item)).Concat(new[] { map.Key.Property.GetValue(item) }).ToArray();
            HostDb.Execute("UPDATE `" + map.Table + "` SET " + string.Join(", ", cols.Select((c, i) => "`" + c.Column + "` = @" + i))
                + " WHERE `" + map.Key.Column + "` = @" + cols.Count, args);
        }

        public void Delete(T item)
        {
            HostDb.Execute("DELETE FROM `" + map.Table + "` WHERE `" + map.Key.Column + "` = @0", map.Key.Property.GetValue(item));
        }

        public void Delete(string sqlCondition, params object[] args)
        {
            HostDb.Execute("DELETE FROM `" + map.Table + "` " + Clause(sqlCondition), args ?? new object[0]);
        }

        List<T> Select(string condition, params object[] args)
        {
            using (var con = HostDb.Open())
            using (var rd = HostDb.Command(con, "SELECT " + string.Join(", ", map.Columns.Select(c => "`" + c.Column + "`"))
                + " FROM `" + map.Table + "` " + Clause(condition), args ?? new object[0]).ExecuteReader())
                return PocoMap.Fill<T>(rd);
        }

        static string Clause(string condition)
        {
            condition = (condition ?? "").Trim();
            return condition.Length == 0 || clause.IsMatch(condition) ? condition : "WHERE " + condition;
        }
    }

    /// <summary>How a class maps to a table: read/write properties, named by [Column] or by
    /// themselves, less [IgnoreColumn]; values are converted to the property types on reading.</summary>
    public partial class PocoMap
    {
        public class ColumnMap
        {
            public string Column;
            public PropertyInfo Property;
        }

        static readonly ConcurrentDictionary<Type, PocoMap> maps = new ConcurrentDictionary<Type, PocoMap>();

        public string Table;
        public bool AutoIncrement;
        public ColumnMap Key;
        public List<ColumnMap> Columns;

        public static PocoMap For(Type type)
        {
            return maps.GetOrAdd(type, t =>
            {
                var table = t.GetCustomAttribute<TableNameAttribute>();
                var pk = t.GetCustomAttribute<PrimaryKeyAttribute>();
                var cols = t.GetProperties(BindingFlags.Public | BindingFlags.Instance)
                    .Where(p => p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0 && p.GetCustomAttribute<IgnoreColumnAttribute>() == null)
                    .Select(p => new ColumnMap { Property = p, Column = (p.GetCustomAttribute<global::PetaPoco.ColumnAttribute>() ?? new global::PetaPoco.ColumnAttribute(p.Name)).Name })
                    .ToList();
                return new PocoMap
                {
                    Table = table != null ? table.TableName : t.Name,
                    AutoIncrement = pk != null && pk.AutoIncrement,
                    Columns = cols,
                    Key = pk == null ? null : cols.FirstOrDefault(c => string.Equals(c.Column, pk.ColumnName, StringComparison.OrdinalIgnoreCase))
                                              ?? cols.FirstOrDefault(c => string.Equals(c.Property.Name, pk.PropertyName, StringComparison.OrdinalIgnoreCase)),
                };
            });
        }

        /// <summary>Reads every row into a new T; result columns match properties case-insensitively.</summary>
        public static List<T> Fill<T>(IDataReader rd)
        {
            var cols = For(typeof(T)).Columns;
            var props = new ColumnMap[rd.FieldCount];
            for (int i = 0; i < rd.FieldCount; i++)
                props[i] = cols.FirstOrDefault(c => string.Equals(c.Column, rd.GetName(i), StringComparison.OrdinalIgnoreCase));
            var list = new List<T>();
            while (rd.Read())
            {
                var item = Activator.CreateInstance<T>();
                for (int i = 0; i < props.Length; i++)
                    if (props[i] != null && !rd.IsDBNull(i))
                        props[i].Property.SetValue(item, To(rd.GetValue(i), props[i].Property.PropertyType));
                list.Add(item);
            }
            return list;
        }

        /// <summary>Converts a database value to a property type (tinyint to bool, int to string …);
        /// NULL gives the type's default.</summary>
        public static object To(object value, Type type)
        {
            var target = Nullable.GetUnderlyingType(type) ?? type;
            if (value == null || value is DBNull)
                return type.IsValueType && target == type ? Activator.CreateInstance(type) : null;
            if (target.IsInstanceOfType(value)) return value;
            if (target == typeof(bool))
            {
                var text = value as string;
                return text == null ? Convert.ToInt64(value) != 0 : text == "1" || (text != "0" && text != "" && bool.Parse(text));
            }
            if (target.IsEnum) return Enum.ToObject(target, Convert.ToInt64(value));
            if (target == typeof(Guid)) return value is byte[] ? new Guid((byte[])value) : Guid.Parse(value.ToString());
            return Convert.ChangeType(value, target, CultureInfo.InvariantCulture);
        }
    }
}
