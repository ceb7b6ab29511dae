// Stand-in for the re-namespaced Lucene 3.0 filter API that the VB part calls; it hands on to Lucene.Net 4.8.
// A 3.0 filter answers for the whole reader, so the 4.8 per-segment sets are joined by their doc base.
using GaldeNo.Modules.Lucene.Net.Index;
using L = global::Lucene.Net;

namespace GaldeNo.Modules.Lucene.Net.Search
{
    public class Filter
    {
        internal L.Search.Filter Inner;

        public DocIdSet GetDocIdSet(IndexReader reader)
        {
            var bits = new L.Util.OpenBitSet(reader.Inner.MaxDoc);
            foreach (var leaf in reader.Inner.Leaves)
            {
                var it = Inner.GetDocIdSet(leaf, leaf.AtomicReader.LiveDocs)?.GetIterator();
                if (it == null) continue;
                for (int d = it.NextDoc(); d != L.Search.DocIdSetIterator.NO_MORE_DOCS; d = it.NextDoc())
                    bits.Set(leaf.DocBase + d);
            }
            return new DocIdSet(bits);
        }
    }

    public class CachingWrapperFilter : Filter
    {
        public CachingWrapperFilter(Filter filter) { Inner = new L.Search.CachingWrapperFilter(filter.Inner); }
    }

    public class DocIdSet
    {
        private readonly L.Search.DocIdSet inner;

        internal DocIdSet(L.Search.DocIdSet set) { inner = set; }

        public DocIdSetIterator Iterator()
        {
            return new DocIdSetIterator(inner.GetIterator() ?? L.Search.DocIdSetIterator.GetEmpty());
        }
    }

    public class DocIdSetIterator
    {
        internal readonly L.Search.DocIdSetIterator Inner;

        internal DocIdSetIterator(L.Search.DocIdSetIterator it) { Inner = it; }
    }
}
