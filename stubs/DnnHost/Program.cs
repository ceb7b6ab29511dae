// Stand-in for the DNN host: a console program for Mono that serves the site folder on 127.0.0.1.
// An HttpListener loop runs inside the ASP.NET application domain made by ApplicationHost and feeds
// each request to HttpRuntime through a SimpleWorkerRequest; when ASP.NET unloads that domain
// (web.config or bin/ changed) a new application host is made.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace DnnHost
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            string site = Path.GetFullPath(args.Length > 0 ? args[0] : "stubs/DnnHost/site");
            int port = int.Parse(args.Length > 1 ? args[1] : Environment.GetEnvironmentVariable("PORT") ?? "8080");
            Console.WriteLine("Serving " + site + " on http://127.0.0.1:" + port + "/");
            while (true)
            {
                // Its own thread: ASP.NET aborts the threads running in the domain it unloads.
                var t = new Thread(() =>
                {
                    try { ((Listener)ApplicationHost.CreateApplicationHost(typeof(Listener), "/", site)).Run(port); }
                    catch (Exception ex) { Console.WriteLine("Application domain ended: " + ex.GetType().Name); }
                });
                t.Start();
                t.Join();
                Thread.Sleep(500);
            }
        }
    }

    /// <summary>Lives in the ASP.NET domain: accepts requests until the domain unloads.</summary>
    public class Listener : MarshalByRefObject
    {
        public override object InitializeLifetimeService() { return null; }

        public void Run(int port)
        {
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            AppDomain.CurrentDomain.DomainUnload += (s, e) => listener.Close();
            while (listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = listener.GetContext(); }
                catch (Exception) { break; }
                ThreadPool.QueueUserWorkItem(_ => Serve(ctx));
            }
        }

        static void Serve(HttpListenerContext ctx)
        {
            try
            {
                var wr = new WorkerRequest(ctx);
                HttpRuntime.ProcessRequest(wr);
                wr.Done.WaitOne();
            }
            catch (Exception ex) { Console.WriteLine(ex); }
            finally { try { ctx.Response.Close(); } catch (Exception) { } }
        }
    }

    /// <summary>One HttpListener request as ASP.NET sees it: verb, body, headers in; status, headers, body out.</summary>
    public class WorkerRequest : SimpleWorkerRequest
    {
        readonly HttpListenerContext ctx;
        readonly byte[] body;
        readonly MemoryStream output = new MemoryStream();
        public readonly ManualResetEvent Done = new ManualResetEvent(false);

        public WorkerRequest(HttpListenerContext ctx)
            : base(ctx.Request.Url.LocalPath.TrimStart('/'), ctx.Request.Url.Query.TrimStart('?'), TextWriter.Null)
        {
            this.ctx = ctx;
            var ms = new MemoryStream();
            if (ctx.Request.HasEntityBody) ctx.Request.InputStream.CopyTo(ms);
            body = ms.ToArray();
        }

        public override string GetHttpVerbName() { return ctx.Request.HttpMethod; }
        /// <summary>
        /// Always reports HTTP/1.1, whatever version the client sent; HttpListener's request
        /// carries the real one in its ProtocolVersion.
        /// </summary>
        public override string GetHttpVersion() { return "HTTP/1.1"; }
        public override string GetRawUrl() { return ctx.Request.RawUrl; }
        public override string GetUriPath() { return ctx.Request.Url.LocalPath; }
        public override string GetFilePath() { return ctx.Request.Url.LocalPath; }
        public override string GetFilePathTranslated() { return MapPath(GetFilePath()); }
        /// <summary>
        /// No path info is split off, so for /Default.aspx/extra the whole path counts as the file
        /// path, whereas ASP.NET normally gives /extra as path info.
        /// </summary>
        public override string GetPathInfo() { return ""; }
        public override string GetRemoteAddress() { return ctx.Request.RemoteEndPoint.Address.ToString(); }
        public override int GetRemotePort() { return ctx.Request.RemoteEndPoint.Port; }
        public override string GetLocalAddress() { return ctx.Request.LocalEndPoint.Address.ToString(); }
        public override int GetLocalPort() { return ctx.Request.LocalEndPoint.Port; }
        public override string GetServerName() { return ctx.Request.Url.Host; }

        public override string GetKnownRequestHeader(int index)
        {
            return ctx.Request.Headers[GetKnownRequestHeaderName(index)];
        }

        public override string GetUnknownRequestHeader(string name) { return ctx.Request.Headers[name]; }

        public override string[][] GetUnknownRequestHeaders()
        {
            var list = new List<string[]>();
            foreach (string name in ctx.Request.Headers.AllKeys)
                if (GetKnownRequestHeaderIndex(name) < 0) list.Add(new[] { name, ctx.Request.Headers[name] });
            return list.ToArray();
        }

        public override byte[] GetPreloadedEntityBody() { return body; }
        public override int GetPreloadedEntityBodyLength() { return body.Length; }
        public override int GetTotalEntityBodyLength() { return body.Length; }
        public override bool IsEntireEntityBodyIsPreloaded() { return true; }

        public override void SendStatus(int statusCode, string statusDescription)
        {
            ctx.Response.StatusCode = statusCode;
            ctx.Response.StatusDescription = statusDescription;
        }

        public override void SendKnownResponseHeader(int index, string value)
        {
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
        }

        public override void SendUnknownResponseHeader(string name, string value)
        {
            switch (name.ToLowerInvariant())
            {
                case "content-length": case "transfer-encoding": case "connection": case "keep-alive": case "server": case "date": return;
                case "content-type": ctx.Response.ContentType = value; return;
                case "location": ctx.Response.RedirectLocation = value; return;
                default: ctx.Response.Headers.Add(name, value); return;
            }
        }

        public override void SendResponseFromMemory(byte[] data, int length) { output.Write(data, 0, length); }

        public override void SendResponseFromMemory(IntPtr data, int length)
        {
            var buf = new byte[length];
            System.Runtime.InteropServices.Marshal.Copy(data, buf, 0, length);
            output.Write(buf, 0, length);
        }

        public override void SendResponseFromFile(string filename, long offset, long length)
        {
            using (var fs = File.OpenRead(filename))
            {
                if (length < 0) length = fs.Length - offset;
                fs.Seek(offset, SeekOrigin.Begin);
                var buf = new byte[length];
                int n = fs.Read(buf, 0, buf.Length);
                output.Write(buf, 0, n);
            }
        }

        /// <summary>
        /// Does nothing: output stays in memory until EndOfRequest, so Response.Flush sends nothing
        /// early, unlike a normal ASP.NET host, which sends flushed output to the client at once.
        /// </summary>
        public override void FlushResponse(bool finalFlush) { }

        public override void EndOfRequest()
        {
            try
            {
                ctx.Response.ContentLength64 = output.Length;
                output.WriteTo(ctx.Response.OutputStream);
            }
            catch (Exception ex) { Console.WriteLine(ex.Message); }
            Done.Set();
        }
    }
}
