// Stand-in for the re-namespaced Lucene 3.0 utilities that the VB part calls; they hand on to Lucene.Net 4.8.
using System;
using GaldeNo.Modules.Lucene.Net.Search;
using LuceneVersion = global::Lucene.Net.Util.LuceneVersion;

namespace GaldeNo.Modules.Lucene.Net.Util
{
    /// <summary>
    /// Only LUCENE_30 is defined, unlike Lucene 3.0, whose Version also lists earlier releases.
    /// </summary>
    public enum Version { LUCENE_30 }

    internal static class VersionMap
    {
#pragma warning disable 618
        public static LuceneVersion Of(Version v) { return (LuceneVersion)Enum.Parse(typeof(LuceneVersion), v.ToString()); }
#pragma warning restore 618
    }

    public class OpenBitSetDISI
    {
        private readonly global::Lucene.Net.Util.OpenBitSetDISI inner;

        public OpenBitSetDISI(DocIdSetIterator disi, int maxSize)
        {
            inner = new global::Lucene.Net.Util.OpenBitSetDISI(disi.Inner, maxSize);
        }

        public void InPlaceAnd(DocIdSetIterator disi) { inner.InPlaceAnd(disi.Inner); }

        public long Cardinality() { return inner.Cardinality; }
    }
}
