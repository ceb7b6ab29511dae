// Stand-in for the re-namespaced Lucene 3.0 store API that the VB part calls; it hands on to Lucene.Net 4.8.
using System;
using System.IO;

namespace GaldeNo.Modules.Lucene.Net.Store
{
    public abstract class Directory : IDisposable
    {
        internal global::Lucene.Net.Store.Directory Inner;

        public void Dispose() { Inner.Dispose(); }
    }

    public class FSDirectory : Directory
    {
        public static FSDirectory Open(DirectoryInfo path)
        {
            return new FSDirectory { Inner = global::Lucene.Net.Store.FSDirectory.Open(path) };
        }
    }
}
