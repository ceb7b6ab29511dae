using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Reflection;

namespace GaldeNo.Modules.ContentPro.Components
{
    /// <summary>
    /// The dynamic content a view hands to its Razor template: values set by name through the
    /// indexer (item["Title"] = ...) or as members (item.ModulePath = ...), read back as members
    /// (Model.Content.List). Names are compared ignoring case when ignoreCase is set; reading a
    /// name never set throws when throwOnMissing is set and gives null otherwise. The public
    /// properties of source, when given, are the first values.
    /// </summary>
    public class Expando : DynamicObject
    {
        private readonly Dictionary<string, object> values;
        private readonly bool throwOnMissing;

        public Expando() : this(false, true, null)
        {
        }

        public Expando(bool ignoreCase, bool throwOnMissing) : this(ignoreCase, throwOnMissing, null)
        {
        }

        public Expando(bool ignoreCase, bool throwOnMissing, object source)
        {
            values = new Dictionary<string, object>(ignoreCase ? StringComparer.OrdinalIgnoreCase : StringComparer.Ordinal);
            this.throwOnMissing = throwOnMissing;
            if (source != null)
            {
                foreach (PropertyInfo p in source.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
                {
                    if (p.GetIndexParameters().Length == 0)
                    {
                        values[p.Name] = p.GetValue(source, null);
                    }
                }
            }
        }

        public object this[string key]
        {
            get
            {
                object value;
                if (values.TryGetValue(key, out value) || !throwOnMissing)
                {
                    return value;
                }
                throw new KeyNotFoundException("The content has no value named " + key + ".");
            }
            set { values[key] = value; }
        }

        public override bool TryGetMember(GetMemberBinder binder, out object result)
        {
            return values.TryGetValue(binder.Name, out result) || !throwOnMissing;
        }

        public override bool TrySetMember(SetMemberBinder binder, object value)
        {
            values[binder.Name] = value;
            return true;
        }
    }
}
