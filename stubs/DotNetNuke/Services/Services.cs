// Stand-in for DNN: DotNetNuke.Services.* (localization, exceptions, event log, scheduling, search,
// notifications, sitemap, output cache), only what the modules call.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Caching;
using System.Web.Hosting;
using System.Web.UI;
using System.Xml;
using DotNetNuke.ComponentModel;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;
using DotNetNuke.Framework;
using DotNetNuke.Host;
using DotNetNuke.Security.Roles;
using DotNetNuke.Services.Log.EventLog;
using DotNetNuke.Services.Search.Entities;
using DotNetNuke.UI.Skins;
using DotNetNuke.UI.Skins.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace DotNetNuke.Services.Localization
{
    public partial class Localization
    {
        public static string LocalResourceDirectory { get { return "App_LocalResources"; } }
        public static string SharedResourceFile { get { return "~/App_GlobalResources/SharedResources.resx"; } }

        public static string GetString(string key) { return GetString(key, SharedResourceFile); }

        /// <summary>The value of key (or key + ".Text") in the .resx at that virtual path; null when absent.</summary>
        public static string GetString(string key, string resourceFile)
        {
            if (string.IsNullOrEmpty(key) || string.IsNullOrEmpty(resourceFile)) return null;
            if (!resourceFile.EndsWith(".resx", StringComparison.OrdinalIgnoreCase)) resourceFile += ".resx";
            // This stub reads only the one .resx at that path, with no per-language file, portal
            // or host override, or fallback to other files, unlike DNN, which looks up the current
            // culture's resource files before the default ones.
            Dictionary<string, string> entries = Entries(resourceFile);
            string value;
            if (entries.TryGetValue(key, out value) || entries.TryGetValue(key + ".Text", out value)) return value;
            return null;
        }

        private static Dictionary<string, string> Entries(string virtualPath)
        {
            string cacheKey = "Localization:" + virtualPath;
            Dictionary<string, string> entries = HttpRuntime.Cache[cacheKey] as Dictionary<string, string>;
            if (entries != null) return entries;
            entries = new Dictionary<string, string>();
            string file = HostingEnvironment.MapPath(virtualPath);
            if (file == null || !File.Exists(file)) return entries;
            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            foreach (XmlElement data in doc.SelectNodes("/root/data"))
            {
                XmlNode value = data.SelectSingleNode("value");
                entries[data.GetAttribute("name")] = value != null ? value.InnerText : "";
            }
            HttpRuntime.Cache.Insert(cacheKey, entries, new CacheDependency(file));
            return entries;
        }
    }

    public partial class Locale
    {
        public string Code { get; set; }
    }

    public partial interface ILocaleController
    {
        Dictionary<string, Locale> GetLocales(int portalID);
    }

    /// <summary>The stand-in site has one language, the current culture.</summary>
    public partial class LocaleController : ComponentBase<ILocaleController, LocaleController>, ILocaleController
    {
        /// <summary>
        /// portalID is ignored and only the current culture is returned (en-US under the invariant
        /// culture), unlike DNN, which returns the languages enabled for that portal.
        /// </summary>
        public Dictionary<string, Locale> GetLocales(int portalID)
        {
            string code = CultureInfo.CurrentCulture.Name == "" ? "en-US" : CultureInfo.CurrentCulture.Name;
            return new Dictionary<string, Locale> { { code, new Locale { Code = code } } };
        }
    }
}

namespace DotNetNuke.Services.Exceptions
{
    [StandardModule]
    public sealed partial class Exceptions
    {
        /// <summary>Writes the exception to the event log.</summary>
        public static void LogException(Exception exc)
        {
            LogInfo log = new LogInfo { LogTypeKey = "GENERAL_EXCEPTION" };
            log.AddProperty("Exception", exc.ToString());
            new EventLogController().AddLog(log);
        }

        /// <summary>Logs the exception and shows its message at the top of the control; a thread abort (a redirect) passes.</summary>
        public static void ProcessModuleLoadException(Control ctrl, Exception exc)
        {
            if (exc is System.Threading.ThreadAbortException) return;
            LogException(exc);
            if (ctrl != null) Skin.AddModuleMessage(ctrl, "Error: " + HttpUtility.HtmlEncode(exc.Message), ModuleMessage.ModuleMessageType.RedError);
        }
    }
}

namespace DotNetNuke.Services.Log.EventLog
{
    public partial class LogInfo
    {
        private readonly StringBuilder properties = new StringBuilder();

        public string LogTypeKey { get; set; }

        public void AddProperty(string propertyName, string propertyValue)
        {
            properties.Append(propertyName).Append(": ").Append(propertyValue).Append('\n');
        }

        internal string Properties { get { return properties.ToString(); } }
    }

    /// <summary>Rows in the host table EventLog.</summary>
    public partial class EventLogController
    {
        public enum EventLogType { ADMIN_ALERT }

        public void AddLog(LogInfo logInfo)
        {
            HostDb.Execute("INSERT INTO EventLog (LogTypeKey, LogProperties) VALUES (@0, @1)", logInfo.LogTypeKey ?? "", logInfo.Properties);
        }

        public void AddLog(string propertyName, string propertyValue, EventLogType logType)
        {
            LogInfo log = new LogInfo { LogTypeKey = logType.ToString() };
            log.AddProperty(propertyName, propertyValue);
            AddLog(log);
        }
    }
}

namespace DotNetNuke.Services.Scheduling
{
    public partial class ScheduleHistoryItem
    {
        private readonly StringBuilder notes = new StringBuilder();

        public bool Succeeded { get; set; }
        public string LogNotes { get { return notes.ToString(); } }

        public void AddLogNote(string notes) { this.notes.Append(notes); }
    }

    /// <summary>A scheduled task; the host runs DoWork and records ScheduleHistoryItem.</summary>
    public abstract partial class SchedulerClient
    {
        public ScheduleHistoryItem ScheduleHistoryItem { get; set; }

        public abstract void DoWork();

        /// <summary>
        /// An empty body here, unlike DNN, where Progressing raises the scheduler's progress event.
        /// </summary>
        public void Progressing() { }

        public void Errored(ref Exception objException)
        {
            ScheduleHistoryItem.Succeeded = false;
            ScheduleHistoryItem.AddLogNote("Error: " + objException.Message);
        }
    }
}

namespace DotNetNuke.Services.Search.Entities
{
    public partial class SearchDocument
    {
        public string UniqueKey { get; set; }
        public int PortalId { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        public string Body { get; set; }
        public DateTime ModifiedTimeUtc { get; set; }
    }
}

namespace DotNetNuke.Services.Search.Internals
{
    public partial interface IInternalSearchController
    {
        void DeleteSearchDocument(SearchDocument searchDocument);
    }

    /// <summary>The stand-in host keeps no search index of its own: nothing to delete.</summary>
    public partial class InternalSearchController : ServiceLocator<IInternalSearchController, InternalSearchController>, IInternalSearchController
    {
        /// <summary>
        /// An empty body in this stub, unlike DNN, which removes the document from its search
        /// index.
        /// </summary>
        public void DeleteSearchDocument(SearchDocument searchDocument) { }
    }
}

namespace DotNetNuke.Services.Social.Notifications
{
    public partial class NotificationType
    {
        public int NotificationTypeId { get; set; }
    }

    public partial class Notification
    {
        public int NotificationTypeID { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public bool IncludeDismissAction { get; set; }
        public int SenderUserID { get; set; }
    }

    public partial interface INotificationsController
    {
        NotificationType GetNotificationType(string name);
        void SendNotification(Notification notification, int portalId, IList<RoleInfo> roles, IList<UserInfo> users);
    }

    /// <summary>The stand-in host has no message centre: notifications go to the event log.</summary>
    public partial class NotificationsController : ServiceLocator<INotificationsController, NotificationsController>, INotificationsController
    {
        /// <summary>
        /// Any name gives a new type with id -1 in this stub, unlike DNN, which looks the type up
        /// by name.
        /// </summary>
        public NotificationType GetNotificationType(string name) { return new NotificationType { NotificationTypeId = -1 }; }

        /// <summary>
        /// Nothing is delivered here; portalId and roles are ignored and the users, subject and
        /// body only go to the event log, unlike DNN, which puts the notification in each user's
        /// and role member's inbox.
        /// </summary>
        public void SendNotification(Notification notification, int portalId, IList<RoleInfo> roles, IList<UserInfo> users)
        {
            LogInfo log = new LogInfo { LogTypeKey = "NOTIFICATION" };
            log.AddProperty("To", string.Join(", ", (users ?? new List<UserInfo>()).Select(u => u.Username)));
            log.AddProperty("Subject", notification.Subject);
            log.AddProperty("Body", notification.Body);
            new EventLogController().AddLog(log);
        }
    }
}

namespace DotNetNuke.Services.Sitemap
{
    public enum SitemapChangeFrequency { Daily }

    public partial class SitemapUrl
    {
        public string Url { get; set; }
        public float Priority { get; set; }
        public DateTime LastModified { get; set; }
        public SitemapChangeFrequency ChangeFrequency { get; set; }
    }

    public abstract partial class SitemapProvider
    {
        public abstract List<SitemapUrl> GetUrls(int portalId, PortalSettings ps, string version);
    }
}

namespace DotNetNuke.Services.OutputCache
{
    /// <summary>
    /// A response filter that passes the page through and, unless HasErrored, copies it into
    /// CaptureStream; StopFiltering hands the captured text to AddItemToCache.
    /// </summary>
    public abstract partial class OutputCacheResponseFilter : Stream
    {
        /// <summary>
        /// maxVaryByCount is ignored by this stub, unlike DNN, which keeps it on the filter as
        /// MaxVaryByCount.
        /// </summary>
        protected OutputCacheResponseFilter(Stream filterChain, string cacheKey, TimeSpan cacheDuration, int maxVaryByCount)
        {
            ChainedStream = filterChain;
            CacheKey = cacheKey;
            CacheDuration = cacheDuration;
        }

        public Stream ChainedStream { get; set; }
        public Stream CaptureStream { get; set; }
        public string CacheKey { get; set; }
        public TimeSpan CacheDuration { get; set; }
        public bool HasErrored { get; set; }

        protected abstract void AddItemToCache(int itemId, string output);
        protected abstract void RemoveItemFromCache(int itemId);

        public virtual void StopFiltering(int itemId, bool deleteData)
        {
            if (!HasErrored && CaptureStream != null)
            {
                CaptureStream.Position = 0;
                AddItemToCache(itemId, new StreamReader(CaptureStream, Encoding.UTF8).ReadToEnd());
            }
            if (deleteData) RemoveItemFromCache(itemId);
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            ChainedStream.Write(buffer, offset, count);
            if (!HasErrored && CaptureStream != null) CaptureStream.Write(buffer, offset, count);
        }

        public override void Flush()
        {
            ChainedStream.Flush();
            if (!HasErrored && CaptureStream != null) CaptureStream.Flush();
        }

        public override bool CanRead { get { return false; } }
        public override bool CanSeek { get { return false; } }
        public override bool CanWrite { get { return true; } }
        public override long Length { get { throw new NotSupportedException(); } }
        public override long Position { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }
        public override int Read(byte[] buffer, int offset, int count) { throw new NotSupportedException(); }
        public override long Seek(long offset, SeekOrigin origin) { throw new NotSupportedException(); }
        public override void SetLength(long value) { throw new NotSupportedException(); }
    }
}

namespace DotNetNuke.Services.Authentication { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
namespace DotNetNuke.Services.Cache { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
namespace DotNetNuke.Services.Mail { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
namespace DotNetNuke.Services.Social.Messaging { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
namespace DotNetNuke.Services.Tokens { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
namespace DotNetNuke.Tokens { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
namespace DotNetNuke.Instrumentation { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
namespace DotNetNuke.Capabilities { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
namespace DotNetNuke.Collections { /// <summary>Only imported; nothing in it is used.</summary>
    public partial class StandInNamespace { } }
