// Stand-in for the re-namespaced Lucene 3.0 analyzers that the VB part calls; they hand on to Lucene.Net 4.8.
using GaldeNo.Modules.Lucene.Net.Util;

namespace GaldeNo.Modules.Lucene.Net.Analysis
{
    public abstract class Analyzer
    {
        internal global::Lucene.Net.Analysis.Analyzer Inner;
    }
}

namespace GaldeNo.Modules.Lucene.Net.Analysis.Standard
{
    public class StandardAnalyzer : Analyzer
    {
        public StandardAnalyzer(Version matchVersion)
        {
            Inner = new global::Lucene.Net.Analysis.Standard.StandardAnalyzer(VersionMap.Of(matchVersion));
        }
    }
}

namespace GaldeNo.Modules.Lucene.Net.Analysis.CJK
{
    public class CJKAnalyzer : Analyzer
    {
        public CJKAnalyzer(Version matchVersion)
        {
            Inner = new global::Lucene.Net.Analysis.Cjk.CJKAnalyzer(VersionMap.Of(matchVersion));
        }
    }
}
