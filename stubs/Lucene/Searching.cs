// Stand-in for the re-namespaced Lucene 3.0 search and query-parser API that the VB part calls; it hands on to
// Lucene.Net 4.8 (Lucene.Net.QueryParser's classic parser).
using GaldeNo.Modules.Lucene.Net.Analysis;
using GaldeNo.Modules.Lucene.Net.Documents;
using GaldeNo.Modules.Lucene.Net.Index;
using GaldeNo.Modules.Lucene.Net.Util;
using L = global::Lucene.Net;

namespace GaldeNo.Modules.Lucene.Net.Search
{
    /// <summary>
    /// Query and the classes below only carry the Lucene.Net 4.8 object they wrap in Inner; each
    /// call hands that object on.
    /// </summary>
    public class Query
    {
        internal L.Search.Query Inner;
    }

    public class TermQuery : Query
    {
        public TermQuery(Term t) { Inner = new L.Search.TermQuery(t.Inner); }
    }

    /// <summary>The documents a query matches, as a filter.</summary>
    public class QueryWrapperFilter : Filter
    {
        public QueryWrapperFilter(Query query) { Inner = new L.Search.QueryWrapperFilter(query.Inner); }
    }

    /// <summary>
    /// Only each hit's document number is copied. Unlike Lucene's ScoreDoc and TopDocs, these carry
    /// no score and no total hit count.
    /// </summary>
    public class ScoreDoc
    {
        public int Doc { get; internal set; }
    }

    public class TopDocs
    {
        public ScoreDoc[] ScoreDocs { get; internal set; }
    }

    public class IndexSearcher
    {
        private readonly L.Search.IndexSearcher inner;

        public IndexSearcher(IndexReader r) { inner = new L.Search.IndexSearcher(r.Inner); }

        /// <summary>The best n hits of the query, restricted by the filter when one is given.</summary>
        public TopDocs Search(Query query, Filter filter, int n)
        {
            var top = inner.Search(query.Inner, filter == null ? null : filter.Inner, System.Math.Max(n, 1));
            var docs = new ScoreDoc[top.ScoreDocs.Length];
            for (int i = 0; i < docs.Length; i++) docs[i] = new ScoreDoc { Doc = top.ScoreDocs[i].Doc };
            return new TopDocs { ScoreDocs = docs };
        }

        public Document Doc(int i) { return new Document(inner.Doc(i)); }
    }
}

namespace GaldeNo.Modules.Lucene.Net.QueryParsers
{
    public class QueryParser
    {
        public enum Operator { OR, AND }

        internal L.QueryParsers.Classic.QueryParser Inner;

        /// <summary>
        /// Lucene 3.0's QueryParser has a public constructor that takes a version, a field and an
        /// analyzer. Here the constructor is protected and empty, so only MultiFieldQueryParser
        /// sets Inner.
        /// </summary>
        protected QueryParser() { }

        public Operator DefaultOperator
        {
            get { return Inner.DefaultOperator == L.QueryParsers.Classic.Operator.AND ? Operator.AND : Operator.OR; }
            set { Inner.DefaultOperator = value == Operator.AND ? L.QueryParsers.Classic.Operator.AND : L.QueryParsers.Classic.Operator.OR; }
        }

        public float FuzzyMinSim { get { return Inner.FuzzyMinSim; } set { Inner.FuzzyMinSim = value; } }
        public int FuzzyPrefixLength { get { return Inner.FuzzyPrefixLength; } set { Inner.FuzzyPrefixLength = value; } }

        public Search.Query Parse(string query) { return new Search.Query { Inner = Inner.Parse(query) }; }
    }

    /// <summary>A parser whose terms match any of the fields.</summary>
    public class MultiFieldQueryParser : QueryParser
    {
        public MultiFieldQueryParser(Version matchVersion, string[] fields, Analyzer a)
        {
            Inner = new L.QueryParsers.Classic.MultiFieldQueryParser(VersionMap.Of(matchVersion), fields, a.Inner);
        }
    }
}
