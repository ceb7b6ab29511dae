// Stand-in for DNN's data layer: the mapping attributes the modules put on their entity classes.
// The repositories of the stand-in (Data/DataContext.cs) read TableName, PrimaryKey, Column and
// IgnoreColumn; Cacheable and Scope change no result and keep nothing.
using System;
using System.Web.Caching;

namespace DotNetNuke.ComponentModel.DataAnnotations
{
    [AttributeUsage(AttributeTargets.Class)]
    public partial class TableNameAttribute : Attribute
    {
        public TableNameAttribute(string tableName) { TableName = tableName; }
        public string TableName { get; set; }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public partial class PrimaryKeyAttribute : Attribute
    {
        public PrimaryKeyAttribute(string columnName) : this(columnName, columnName) { }
        public PrimaryKeyAttribute(string columnName, string propertyName) { ColumnName = columnName; PropertyName = propertyName; AutoIncrement = true; }
        public string ColumnName { get; set; }
        public string PropertyName { get; set; }
        public bool AutoIncrement { get; set; }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public partial class CacheableAttribute : Attribute
    {
        public CacheableAttribute(string cacheKey, CacheItemPriority priority, int timeOut) { }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public partial class ScopeAttribute : Attribute
    {
        public ScopeAttribute(string scope) { }
    }

    [AttributeUsage(AttributeTargets.Property)]
    public partial class IgnoreColumnAttribute : Attribute
    {
    }
}

namespace PetaPoco
{
    [AttributeUsage(AttributeTargets.Property)]
    public partial class ColumnAttribute : Attribute
    {
        public ColumnAttribute(string name) { Name = name; }
        public string Name { get; set; }
    }
}
