// Stand-in for DNN's scheduler: a Schedule row names a SchedulerClient type ("Namespace.Type, Assembly").
// RunSchedule.aspx?id=N runs that task now (host users only), as DNN's "Run Now" does: the type is made with a
// ScheduleHistoryItem, DoWork runs on a thread of its own (no request, no signed-in user) and the outcome and
// log notes are kept in ScheduleHistory.
using System;
using System.Linq;
using System.Threading;
using System.Web.UI;
using DotNetNuke.Entities.Users;
using DotNetNuke.Host;
using DotNetNuke.Services.Scheduling;

namespace DnnHost
{
    public static class Scheduler
    {
        /// <summary>Runs the schedule's task once; returns "Succeeded"/"Failed" and its log notes.</summary>
        public static string Run(int scheduleId)
        {
            var row = HostDb.Query("SELECT TypeFullName FROM Schedule WHERE ScheduleID = @0", scheduleId).FirstOrDefault();
            if (row == null) return "No schedule " + scheduleId;
            var item = new ScheduleHistoryItem();
            long historyId = HostDb.Execute("INSERT INTO ScheduleHistory (ScheduleID, StartDate) VALUES (@0, NOW())", scheduleId);
            var client = (SchedulerClient)Activator.CreateInstance(Type.GetType(Convert.ToString(row["TypeFullName"]), true), item);
            var worker = new Thread(() =>
            {
                try { client.DoWork(); }
                catch (Exception ex) { item.Succeeded = false; item.AddLogNote(ex.ToString()); }
            });
            worker.Start();
            worker.Join();
            HostDb.Execute("UPDATE ScheduleHistory SET EndDate = NOW(), Succeeded = @1, LogNotes = @2 WHERE ScheduleHistoryID = @0",
                           historyId, item.Succeeded, item.LogNotes);
            return (item.Succeeded ? "Succeeded" : "Failed") + "\n" + item.LogNotes;
        }
    }

    /// <summary>RunSchedule.aspx?id=N: runs schedule N now and shows its outcome as text.</summary>
    public class RunSchedulePage : Page
    {
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            Response.ContentType = "text/plain";
            int id;
            if (!UserController.GetCurrentUserInfo().IsSuperUser) { Response.StatusCode = 403; Response.Write("Host users only."); }
            else if (int.TryParse(Request.QueryString["id"], out id)) Response.Write(Scheduler.Run(id));
            else foreach (var r in HostDb.Query("SELECT ScheduleID, FriendlyName FROM Schedule")) Response.Write(r["ScheduleID"] + " " + r["FriendlyName"] + "\n");
        }
    }

    /// <summary>The skin's menu: a link to each visible page of the portal (a page's own Url when it has one).</summary>
    public class TabMenu : Control
    {
        protected override void Render(HtmlTextWriter writer)
        {
            foreach (var t in HostDb.Query("SELECT TabID, TabName, Url FROM Tabs WHERE PortalID = 0 AND IsVisible = 1 AND IsDeleted = 0 ORDER BY TabOrder"))
            {
                string url = Convert.ToString(t["Url"]);
                writer.Write("<a href=\"" + System.Web.HttpUtility.HtmlAttributeEncode(url != "" ? url : DotNetNuke.Common.Globals.NavigateURL(Convert.ToInt32(t["TabID"]))) +
                             "\">" + System.Web.HttpUtility.HtmlEncode(Convert.ToString(t["TabName"])) + "</a> | ");
            }
        }
    }
}
