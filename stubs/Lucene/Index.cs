// Stand-in for the re-namespaced Lucene 3.0 index API that the VB part calls; it hands on to Lucene.Net 4.8.
using GaldeNo.Modules.Lucene.Net.Analysis;
using GaldeNo.Modules.Lucene.Net.Documents;
using GaldeNo.Modules.Lucene.Net.Store;
using L = global::Lucene.Net;

namespace GaldeNo.Modules.Lucene.Net.Index
{
    public class IndexReader : System.IDisposable
    {
        internal L.Index.IndexReader Inner;

        /// <summary>Opens the index in the directory (4.8 readers are always read-only).</summary>
        public static IndexReader Open(Directory d, bool readOnly) { return new IndexReader { Inner = L.Index.DirectoryReader.Open(d.Inner) }; }

        public void Dispose() { Inner.Dispose(); }
    }

    public class Term
    {
        internal readonly L.Index.Term Inner;

        public Term(string fld, string text) { Inner = new L.Index.Term(fld, text); }
    }

    /// <summary>Several indexes read as one.</summary>
    public class MultiReader : IndexReader
    {
        public MultiReader(IndexReader[] subReaders)
        {
            var inner = new L.Index.IndexReader[subReaders.Length];
            for (int i = 0; i < inner.Length; i++) inner[i] = subReaders[i].Inner;
            Inner = new L.Index.MultiReader(inner);
        }
    }

    public class IndexWriter : System.IDisposable
    {
        /// <summary>The most tokens indexed per field (3.0's LIMITED is 10,000).</summary>
        public sealed class MaxFieldLength
        {
            public static readonly MaxFieldLength LIMITED = new MaxFieldLength(10000);
            internal readonly int Limit;
            private MaxFieldLength(int limit) { Limit = limit; }
        }

        private readonly L.Index.IndexWriter inner;

        public IndexWriter(Directory d, Analyzer a, bool create, MaxFieldLength mfl)
        {
            var analyzer = new L.Analysis.Miscellaneous.LimitTokenCountAnalyzer(a.Inner, mfl.Limit);
            var config = new L.Index.IndexWriterConfig(L.Util.LuceneVersion.LUCENE_48, analyzer)
            {
                OpenMode = create ? L.Index.OpenMode.CREATE : L.Index.OpenMode.CREATE_OR_APPEND
            };
            inner = new L.Index.IndexWriter(d.Inner, config);
        }

        /// <summary>Milliseconds to wait for the write lock; the lock is already held once the writer is open.</summary>
        public long WriteLockTimeout { get; set; }

        public static bool IsLocked(Directory d) { return L.Index.IndexWriter.IsLocked(d.Inner); }

        public static void Unlock(Directory d) { L.Index.IndexWriter.Unlock(d.Inner); }

        public void AddDocument(Document doc) { inner.AddDocument(doc.Inner); }

        public void Optimize() { inner.ForceMerge(1); }

        public void Commit() { inner.Commit(); }

        public void Dispose() { inner.Dispose(); }
    }
}
