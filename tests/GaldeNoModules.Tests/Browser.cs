/*
 * Starts a headless Chromium with its DevTools port open and a throw-away profile, then polls the
 * port's target list until it answers and connects a WebSocket to the page target. Open and Eval
 * both go through Send, which numbers each command and waits for the reply that carries that
 * number. Open relies on Eval to see when loading is done. Dispose stops the process and removes
 * the profile folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.WebSockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace GaldeNoModules.Tests
{
    /// <summary>Headless Chromium (Debian's) driven over its DevTools socket: open a page, run script in it.</summary>
    public sealed class Browser : IDisposable
    {
        const int Port = 9333;
        readonly Process chromium;
        readonly ClientWebSocket socket = new ClientWebSocket();
        /// <summary>
        /// The Guid gives each Browser its own profile folder, which Dispose deletes.
        /// </summary>
        readonly string profile = Path.Combine(Path.GetTempPath(), "chromium-" + Guid.NewGuid().ToString("N"));
        int id;

        public Browser()
        {
            chromium = Process.Start(new ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-quic --no-first-run " +
                "--disable-background-networking --disable-component-update --disable-sync --remote-debugging-port=" + Port +
                " --user-data-dir=" + profile + " about:blank") { UseShellExecute = false, RedirectStandardError = true });
            // Standard error is redirected, so it is read and dropped here; an unread redirected
            // pipe can fill up and stall the process.
            chromium.ErrorDataReceived += (s, e) => { };
            chromium.BeginErrorReadLine();
            string list = null;
            // Up to 60 tries, 500 ms apart, so about 30 s for Chromium to start listening.
            for (int i = 0; i < 60 && list == null; i++)
            {
                try { list = new WebClient().DownloadString("http://127.0.0.1:" + Port + "/json/list"); }
                catch (WebException) { Thread.Sleep(500); }
            }
            // The first alternative takes the socket URL of an entry whose type is page. The
            // second takes any socket URL with /page/ in its path. Both expect Chromium's spacing
            // of a space after each colon.
            var page = Regex.Match(list ?? "", "\"type\": \"page\"[^}]*?\"webSocketDebuggerUrl\": \"([^\"]+)\"|\"webSocketDebuggerUrl\": \"(ws://[^\"]+/page/[^\"]+)\"");
            socket.ConnectAsync(new Uri(page.Groups[1].Success ? page.Groups[1].Value : page.Groups[2].Value), CancellationToken.None).Wait();
        }

        /// <summary>Loads the page and waits until its scripts have run.</summary>
        public void Open(string url)
        {
            Send("Page.navigate", "{\"url\":\"" + url + "\"}");
            // Up to 40 checks, 250 ms apart, so about 10 s. The href must equal url exactly. The
            // loop ends quietly when time runs out, and the fixed 1.5 s pause then gives scripts
            // that run after load time to finish.
            for (int i = 0; i < 40 && Eval("location.href === '" + url + "' && document.readyState === 'complete'") != "true"; i++) Thread.Sleep(250);
            Thread.Sleep(1500);
        }

        /// <summary>Evaluates a script in the page; its value as JSON text.</summary>
        public string Eval(string script)
        {
            string reply = Send("Runtime.evaluate", "{\"expression\":" + Quote(script) + ",\"returnByValue\":true}");
            // Takes the first "value" of the reply, either as a quoted JSON string with its
            // escapes kept, or as the raw token up to a comma or brace. A boolean true gives true,
            // and the text abc gives "abc" with its quotes. A result with no value, such as
            // undefined, gives null.
            var m = Regex.Match(reply, "\"value\":(\"(?:[^\"\\\\]|\\\\.)*\"|[^,}]+)");
            return m.Success ? m.Groups[1].Value : null;
        }

        string Send(string method, string parameters)
        {
            // Each command gets the next id, so its reply can be told apart from events and
            // earlier replies.
            int me = ++id;
            var bytes = Encoding.UTF8.GetBytes("{\"id\":" + me + ",\"method\":\"" + method + "\",\"params\":" + parameters + "}");
            socket.SendAsync(new ArraySegment<byte>(bytes), WebSocketMessageType.Text, true, CancellationToken.None).Wait();
            while (true)
            {
                var text = new StringBuilder();
                var buffer = new byte[65536];
                WebSocketReceiveResult r;
                // A message can arrive in several frames; frames are appended until EndOfMessage.
                do
                {
                    r = socket.ReceiveAsync(new ArraySegment<byte>(buffer), CancellationToken.None).Result;
                    text.Append(Encoding.UTF8.GetString(buffer, 0, r.Count));
                } while (!r.EndOfMessage);
                // Events carry no id, and replies to other commands carry other ids. Both are
                // dropped, and reading goes on.
                if (text.ToString().StartsWith("{\"id\":" + me + ",")) return text.ToString();
            }
        }

        static string Quote(string s)
        {
            // Backslashes are doubled before quotes are escaped, so the added backslashes are not
            // doubled again. For example, a"b becomes "a\"b".
            return "\"" + s.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"";
        }

        public void Dispose()
        {
            // Kill throws InvalidOperationException when the process has already exited. Delete's
            // IOException also covers a folder that is missing.
            try { chromium.Kill(); chromium.WaitForExit(5000); } catch (InvalidOperationException) { }
            try { Directory.Delete(profile, true); } catch (IOException) { }
        }
    }
}
