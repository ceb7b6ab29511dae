// Stand-in for the re-namespaced Lucene 3.0 document API that the indexer calls; it hands on to Lucene.Net 4.8.
using L = global::Lucene.Net;

namespace GaldeNo.Modules.Lucene.Net.Documents
{
    public class Document
    {
        internal readonly L.Documents.Document Inner;

        public Document() : this(new L.Documents.Document()) { }
        internal Document(L.Documents.Document inner) { Inner = inner; }

        public void Add(Field field) { Inner.Add(field.Inner); }

        /// <summary>The stored value of the field, or null.</summary>
        public string Get(string name) { return Inner.Get(name); }
    }

    public class Field
    {
        // The indexer stores and indexes every field it adds.
        public enum Store { YES }
        public enum Index { ANALYZED, NOT_ANALYZED }

        internal readonly L.Documents.Field Inner;

        public Field(string name, string value, Store store, Index index)
        {
            var type = new L.Documents.FieldType { IsStored = true, IsIndexed = true, IsTokenized = index == Index.ANALYZED };
            Inner = new L.Documents.Field(name, value ?? "", type);
        }
    }
}
