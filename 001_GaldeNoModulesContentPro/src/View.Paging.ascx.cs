/*
 * Builds the pager for a paged listing: a run of numbered page links plus first, previous, next
 * and last links, each added as a HyperLink to its own panel. Paging takes the total page count,
 * the current page and a Views object whose AbsoluteUrl flag picks Helper.RelativeURL or
 * NavigateURL for every link. The steps run in a fixed order: reset and hide the arrow panels,
 * narrow the numbered window, emit the numbered links, then build the four arrow links. All links
 * share one local url string, and each section reads the filter again from Request, so a tag,
 * category or month/year filter follows the reader from page to page.
 */
using System.Web;
using System.Data.SqlClient;
using System.Web.UI;
using System.Web.UI.WebControls;

using galdeno.Modules.ContentPro.Components;
using System.Web.UI.HtmlControls;


using DotNetNuke;
using DotNetNuke.Common;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Services.Exceptions;
using DotNetNuke.Entities.Modules;
using DotNetNuke.Entities.Modules.Actions;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Host;

namespace galdeno.Modules.ContentPro
{
    /// -----------------------------------------------------------------------------
    /// <summary>
    /// The View.ascx.cs ist used for all view operations
    /// </summary>
    /// -----------------------------------------------------------------------------
    ///
    public partial class View : ContentProModuleBase, IActionable
    {
        /// <summary>
        /// Builds the numbered page links and the first, previous, next and last links for page
        /// NPage of TotPages. Each link keeps the active filter from the query string. A tag or
        /// category filter (cptag, then cpcat) wins over a month/year filter. Page 1 is linked
        /// without a p parameter, and every other page is linked with p=n. When
        /// objView1.AbsoluteUrl is set, URLs come from NavigateURL; otherwise they come from
        /// Helper.RelativeURL.
        /// </summary>
        public void Paging(int TotPages, int NPage, Views objView1)
        {

            // Reset all four arrow panels on every call, because the checks below only ever hide
            // them. This way a panel hidden on an earlier call does not stay hidden.
            pnlNext.Visible = pnlLast.Visible = pnlPrev.Visible = pnlFirst.Visible = true;
            // A page count of zero, one or below zero skips all link building and only reaches the
            // else branch at the end, which hides the two list panels.
            if (TotPages > 1)
            {
                // windowStart is the first numbered link shown; it moves away from 1 only when the
                // current page is 10 or more on a list longer than ten pages.
                int windowStart = 1;
                // lastLinkPage keeps 11 while the window is 1 to 10, so the last-link then jumps
                // to the first page past the window. Example: 30 pages and NPage 5 give a
                // last-link to p=11.
                int lastLinkPage = 11;
                // firstLinkPage keeps 1 whenever the window starts at page 1, so the first-link on
                // a long list then targets p=1.
                int firstLinkPage = 1;
                // TotPages is reassigned below to the end of the visible window, so allPages keeps
                // the real count for the first-link and last-link tests. Inside this branch
                // TotPages stays at least 2, because it is either left as passed or set to a
                // window end of 10 or more.
                int allPages = TotPages;


                // Both panels are set visible here because the else branch at the end hides them,
                // so each call decides their visibility itself instead of keeping an earlier
                // state.
                pnlList.Visible = true;
                pnlPages.Visible = true;

                // filterParam and filterValue are refilled in each section from the request
                // before use, so their values never depend on the order of the sections.
                string url = "", filterParam = "", filterValue = "";

                // Recognition, which pageindex is selected
                if(NPage == TotPages)
                {
                    // This test runs before TotPages is narrowed to the window end, so it compares
                    // against the real last page. Example: 30 pages and NPage 30 hide next and
                    // last; NPage 10, whose window ends at 19, keeps them.
                    pnlNext.Visible = pnlLast.Visible = false;
                }
                if (NPage == 1)
                {
                    // Only the panels are hidden; the first and previous links are still built and
                    // added into them further down.
                    pnlPrev.Visible = pnlFirst.Visible = false;
                }

                // ---------- Pageindex 1 (FirstPage) ------------
                if (TotPages > 10)
                {
                    // Up to page 9 the window is fixed at pages 1 to 10. Example: 30 pages,
                    // current page 5 lists 1 to 10, and TotPages becomes 10.
                    if (NPage < 10)
                    {
                        windowStart = 1; TotPages = 10;
                    }
                    else
                    {
                        // From page 10 on, the window starts one before the current page. Here
                        // lastLinkPage is the page the last-link jumps to and firstLinkPage is the
                        // page the first-link jumps to.
                        windowStart = NPage - 1;
                        // The window fits, so it spans NPage-1 to NPage+9. Example: 30 pages,
                        // NPage 12 lists 11 to 21, and gives lastLinkPage = 22 and
                        // firstLinkPage = 2.
                        if ((NPage - 1) + 10 <= TotPages)
                        {
                            // From here on TotPages means the end of the window, not the page
                            // count. The numbered loop, the previous/next tests and the last-link
                            // for short lists all read this narrowed value.
                            TotPages = (NPage - 1) + 10;
                            // lastLinkPage lands one past the window end, so the last-link
                            // continues right after the last numbered link.
                            lastLinkPage = NPage + 10;
                            // firstLinkPage sits ten pages before the current page. Example: NPage
                            // 15 of 30 gives a window of 14 to 24 and a first-link to page 5.
                            firstLinkPage = NPage - 10;
                        }
                        else
                        {
                            // The window runs to the real last page, so the last-link points
                            // there. Example: 15 pages, NPage 12 lists 11 to 15, and gives
                            // lastLinkPage = 15 and firstLinkPage = 2.
                            lastLinkPage = TotPages; firstLinkPage = NPage - 10;
                        }
                    }
                }

                // Pages run from windowStart to the window end inclusive. With windowStart = 1
                // and no cap, every page from 1 to TotPages is listed.
                for (int p = windowStart; p <= TotPages; p++)
                {
                    // The switch only separates page 1 from the rest; every case assigns url
                    // before the link below reads it, so no URL from an earlier iteration is
                    // reused.
                    switch (p)
                    {
                        // Page 1 gets no p parameter, so its URL matches the unpaged listing.
                        case 1:
                            // cptag is checked before cpcat, so only one filter is carried into
                            // the link when both are present.
                            if (Request["cptag"] != null || Request["cpcat"] != null)
                            {
                                // The Request indexer looks the key up across query string, form,
                                // cookies and server variables, so a form field or cookie with the
                                // name cptag or cpcat also counts as a filter here.
                                if (Request["cptag"] != null)
                                {
                                    filterParam = "cptag=";
                                    filterValue = Request["cptag"];
                                }
                                else
                                {
                                    filterParam = "cpcat=";
                                    filterValue = Request["cpcat"];
                                }

                                // AbsoluteUrl comes from the same objView1 for every link, so all
                                // links of one call use the same URL builder.
                                if (!objView1.AbsoluteUrl)
                                {
                                    url = Helper.RelativeURL(TabId, PortalSettings, "", filterParam+filterValue);
                                }
                                else
                                {
                                    url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", filterParam+filterValue);
                                }
                            }
                            else if (Request["month"] != null || Request["year"] != null)
                            {
                                if (!objView1.AbsoluteUrl)
                                {
                                    // The page 1 year/month string starts with "&" because no p=
                                    // precedes it. The p= variants further down join with
                                    // "&year=".
                                    url = Helper.RelativeURL(TabId, PortalSettings, "", "&year=" + Request["year"] + "&month="+Request["month"]);
                                }
                                else
                                {
                                    url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "&year=" + Request["year"] + "&month=" + Request["month"]);
                                }
                            }
                            else
                            {
                                if (!objView1.AbsoluteUrl)
                                {
                                    // With no filter, page 1 gets the plain tab URL, the same
                                    // target the previous-link uses when the reader is on page 2.
                                    url = Helper.RelativeURL(TabId, PortalSettings, "", "");
                                }
                                else
                                {
                                    url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "");
                                }
                            }
                            break;
                        // Pages above 1 add p=n to whichever filter is active.
                        default:
                            // The filter check is repeated for each page rather than once before
                            // the loop, so every iteration rebuilds filterParam and filterValue
                            // from Request.
                            if (Request["cptag"] != null || Request["cpcat"] != null)
                            {
                                if (Request["cptag"] != null)
                                {
                                    filterParam = "cptag=";
                                    filterValue = Request["cptag"];
                                }
                                else
                                {
                                    filterParam = "cpcat=";
                                    filterValue = Request["cpcat"];
                                }

                                if (!objView1.AbsoluteUrl)
                                {
                                    // RelativeURL gets p and the filter joined by & into one
                                    // string. Example: page 3 with cptag=x yields p=3&cptag=x.
                                    url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + p + "&" + filterParam + filterValue);
                                }
                                else
                                {
                                    // NavigateURL gets p and the filter as two separate string
                                    // arguments, while RelativeURL above gets them joined by &.
                                    url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + p, filterParam + filterValue);
                                }
                            }
                            else if (Request["month"] != null || Request["year"] != null)
                            {
                                if (!objView1.AbsoluteUrl)
                                {
                                    // p, year and month form one string for both builders. A
                                    // request with only year or only month still adds both keys,
                                    // the missing one with an empty value, because a null string
                                    // concatenates as empty in C#.
                                    url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + p + "&year=" + Request["year"] + "&month=" + Request["month"]);
                                }
                                else
                                {
                                    // Unlike the tag branch, the year/month part is joined into
                                    // the same argument as p instead of being passed separately.
                                    url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p="+p+"&year=" + Request["year"] + "&month=" + Request["month"]);
                                }
                            }
                            else
                            {
                                if (!objView1.AbsoluteUrl)
                                {
                                    // Example: 5 pages and no filter give the bare page 1 link
                                    // followed by links to p=2 through p=5.
                                    url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + p);
                                }
                                else
                                {
                                    url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + p);
                                }
                            }
                            break;
                    }

                    // The ID "link"+p stays unique inside pnlPages, because each page number
                    // appears at most once per window.
                    HyperLink pageLink = new HyperLink();
                    pageLink.ID = "link" + p;
                    pageLink.Text = p.ToString();
                    // url holds the value the switch just built for this p, so the text and target
                    // of each numbered link always match.
                    pageLink.NavigateUrl = url;

                    // Marks the current page so it can be styled apart from the other numbers.
                    if (NPage == p)
                    {
                        // currentPage is the only CSS class set on a numbered link; the other
                        // numbers keep no class.
                        pageLink.CssClass = "currentPage";
                    }

                    // Links are appended in ascending page order, from windowStart up to the
                    // window end.
                    pnlPages.Controls.Add(pageLink);
                }

                // ------------- First-Link --------------

                HyperLink linkFirst = new HyperLink();
                // The ID is fixed, so each call adds a single linkFirst to pnlFirst.
                linkFirst.ID = "linkFirst";
                // Both the real page count and the current page must exceed 9 for the first-link
                // to become "..." or be hidden; otherwise it shows "|<". Example: 30 pages and
                // NPage 15 show "...".
                if (allPages > 9 && NPage > 9)
                {
                    // The hide test measures the distance to the last page, the same test the
                    // last-link uses, so near the end both are hidden. Example: 25 pages and NPage
                    // 20 give 30 >= 25, which hides the first-link.
                    if (NPage + 10 >= allPages)
                    {
                        linkFirst.Visible = false;
                    }
                    else
                    {
                        linkFirst.Text = "...";
                    }
                }
                else
                {
                    // "|<" also appears on a long list while NPage is 9 or less, where
                    // firstLinkPage is still 1.
                    linkFirst.Text = "|<";
                }

                // With a capped window, the first-link jumps ten pages back to firstLinkPage.
                // Otherwise it goes to page 1 with no p parameter.
                if (allPages > 10)
                {
                    // When more than ten pages exist but NPage is below 10, firstLinkPage is still
                    // 1, so this URL carries p=1 instead of the bare URL of the numbered page 1
                    // link.
                    if (Request["cptag"] != null || Request["cpcat"] != null)
                    {
                        if (Request["cptag"] != null)
                        {
                            filterParam = "cptag=";
                            filterValue = Request["cptag"];
                        }
                        else
                        {
                            filterParam = "cpcat=";
                            filterValue = Request["cpcat"];
                        }

                        if (!objView1.AbsoluteUrl)
                        {
                            // Same join as the numbered links, with firstLinkPage in place of the
                            // loop page. Example: NPage 15 with cptag=x gives p=5&cptag=x.
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + firstLinkPage + "&" + filterParam + filterValue);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + firstLinkPage, filterParam + filterValue);
                        }
                    }
                    else if (Request["month"] != null || Request["year"] != null)
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + firstLinkPage + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p="+firstLinkPage+"&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                    }
                    else
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            // Example: 30 pages, no filter: NPage 15 gives p=5 and NPage 3 gives
                            // p=1.
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p="+firstLinkPage);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + firstLinkPage);
                        }
                    }
                }
                else
                {
                    // With ten pages or fewer the window is never narrowed, so the first-link goes
                    // straight to the unpaged URL with the active filter.
                    if (Request["cptag"] != null || Request["cpcat"] != null)
                    {
                        if (Request["cptag"] != null)
                        {
                            filterParam = "cptag=";
                            filterValue = Request["cptag"];
                        }
                        else
                        {
                            filterParam = "cpcat=";
                            filterValue = Request["cpcat"];
                        }

                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", filterParam + filterValue);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", filterParam + filterValue);
                        }
                    }
                    else if (Request["month"] != null || Request["year"] != null)
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                    }
                    else
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "");
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "");
                        }
                    }
                }

                // Every branch above assigns url, so no value from the numbered loop leaks into
                // this link.
                linkFirst.NavigateUrl = url;
                // The link is added even when it or pnlFirst is hidden, so a linkFirst control
                // exists in the panel after every call with more than one page.
                pnlFirst.Controls.Add(linkFirst);
                // ------------------------------------------------

                // ------------- Previous-Link --------------

                HyperLink linkPrev = new HyperLink();
                linkPrev.ID = "linkPrev";
                // linkPrev always shows "<"; unlike the first-link and last-link it has no "..."
                // or hidden variant of its own.
                linkPrev.Text = "<";

                // The three blocks below run in sequence, so the last one that matches decides
                // linkPrev.NavigateUrl. After the window step TotPages is at least 2, so the test
                // before the third block is always true, and its NPage-1 target always wins. On
                // page 1 pnlPrev is already hidden.
                if (NPage == TotPages)
                {
                    // NPage == TotPages together with NPage == 1 needs a single page, which the
                    // outer TotPages > 1 test rules out.
                    if (NPage == 1)
                    {
                        if (Request["cptag"] != null || Request["cpcat"] != null)
                        {
                            if (Request["cptag"] != null)
                            {
                                filterParam = "cptag=";
                                filterValue = Request["cptag"];
                            }
                            else
                            {
                                filterParam = "cpcat=";
                                filterValue = Request["cpcat"];
                            }

                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", filterParam + filterValue);
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", filterParam + filterValue);
                            }
                        }
                        else if (Request["month"] != null || Request["year"] != null)
                        {
                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "year=" + Request["year"] + "&month=" + Request["month"]);
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "year=" + Request["year"] + "&month=" + Request["month"]);
                            }
                        }
                        else
                        {
                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "");
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "");
                            }
                        }
                    }
                    else
                    {
                        // Reached when the current page is also the window end, which only happens
                        // on the real last page. Example: 8 pages and NPage 8 build p=7 here, and
                        // the third block later rebuilds the same value.
                        if (Request["cptag"] != null || Request["cpcat"] != null)
                        {
                            if (Request["cptag"] != null)
                            {
                                filterParam = "cptag=";
                                filterValue = Request["cptag"];
                            }
                            else
                            {
                                filterParam = "cpcat=";
                                filterValue = Request["cpcat"];
                            }

                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage - 1) + "&" + filterParam + filterValue);
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage - 1), filterParam + filterValue);
                            }
                        }
                        else if (Request["month"] != null || Request["year"] != null)
                        {
                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage - 1) + "&year=" + Request["year"] + "&month=" + Request["month"]);
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage - 1) + "&year=" + Request["year"] + "&month=" + Request["month"]);
                            }
                        }
                        else
                        {
                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage - 1));
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage - 1));
                            }
                        }
                    }
                    linkPrev.NavigateUrl = url;
                }

                // On page 1 this stores the unpaged URL, which the third block below then
                // replaces.
                if (NPage == 1)
                {
                    if (Request["cptag"] != null || Request["cpcat"] != null)
                    {
                        if (Request["cptag"] != null)
                        {
                            filterParam = "cptag=";
                            filterValue = Request["cptag"];
                        }
                        else
                        {
                            filterParam = "cpcat=";
                            filterValue = Request["cpcat"];
                        }

                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", filterParam + filterValue);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", filterParam + filterValue);
                        }
                    }
                    else if (Request["month"] != null || Request["year"] != null)
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                    }
                    else
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "");
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "");
                        }
                    }
                    linkPrev.NavigateUrl = url;
                }

                // True for every NPage here, as explained above, so this URL is the one linkPrev
                // keeps.
                if (NPage < TotPages || NPage > 1)
                {
                    // Previous from page 2 points at page 1 without a p parameter, matching the
                    // URL the numbered page 1 link uses.
                    if (NPage - 1 == 1)
                    {
                        if (Request["cptag"] != null || Request["cpcat"] != null)
                        {
                            if (Request["cptag"] != null)
                            {
                                filterParam = "cptag=";
                                filterValue = Request["cptag"];
                            }
                            else
                            {
                                filterParam = "cpcat=";
                                filterValue = Request["cpcat"];
                            }

                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", filterParam + filterValue);
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", filterParam + filterValue);
                            }
                        }
                        else if (Request["month"] != null || Request["year"] != null)
                        {
                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "year=" + Request["year"] + "&month=" + Request["month"]);
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "year=" + Request["year"] + "&month=" + Request["month"]);
                            }
                        }
                        else
                        {
                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "");
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "");
                            }
                        }
                    }
                    else
                    {
                        if (Request["cptag"] != null || Request["cpcat"] != null)
                        {
                            if (Request["cptag"] != null)
                            {
                                filterParam = "cptag=";
                                filterValue = Request["cptag"];
                            }
                            else
                            {
                                filterParam = "cpcat=";
                                filterValue = Request["cpcat"];
                            }

                            if (!objView1.AbsoluteUrl)
                            {
                                // Example: NPage 7 with cpcat=x gives p=6&cpcat=x through
                                // RelativeURL.
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage - 1) + "&" + filterParam + filterValue);
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage - 1), filterParam + filterValue);
                            }
                        }
                        else if (Request["month"] != null || Request["year"] != null)
                        {
                            if (!objView1.AbsoluteUrl)
                            {
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage - 1) + "&year=" + Request["year"] + "&month=" + Request["month"]);
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage - 1) + "&year=" + Request["year"] + "&month=" + Request["month"]);
                            }
                        }
                        else
                        {
                            if (!objView1.AbsoluteUrl)
                            {
                                // Example: NPage 12 with no filter gives p=11, which is also
                                // windowStart, so previous lands on the first numbered link of the
                                // window.
                                url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage - 1));
                            }
                            else
                            {
                                url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage - 1));
                            }
                        }
                    }
                    // Whatever the two earlier blocks stored in linkPrev.NavigateUrl is replaced
                    // by this assignment.
                    linkPrev.NavigateUrl = url;
                }

                // linkPrev is added even on page 1, where pnlPrev was hidden at the start.
                pnlPrev.Controls.Add(linkPrev);

                // ------------------------------------------------

                // -------------- Next-Link -----------------------

                HyperLink linkNext = new HyperLink();
                linkNext.ID = "linkNext";
                // linkNext always shows ">"; its visibility depends only on pnlNext.
                linkNext.Text = ">";

                // As with linkPrev, the last matching block sets the URL. The third block always
                // matches and points to NPage+1. On the last page pnlNext is hidden at the start.
                if (NPage == TotPages)
                {
                    if (Request["cptag"] != null || Request["cpcat"] != null)
                    {
                        if (Request["cptag"] != null)
                        {
                            filterParam = "cptag=";
                            filterValue = Request["cptag"];
                        }
                        else
                        {
                            filterParam = "cpcat=";
                            filterValue = Request["cpcat"];
                        }

                        if (!objView1.AbsoluteUrl)
                        {
                            // On the last page the next-link would point at the current page, so
                            // it goes nowhere new.
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + NPage + "&" + filterParam + filterValue);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + NPage, filterParam + filterValue);
                        }
                    }
                    else if (Request["month"] != null || Request["year"] != null)
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + NPage + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + NPage + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                    }
                    else
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p="+NPage);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + NPage);
                        }
                    }
                    // This value lasts only until the third block below reassigns
                    // linkNext.NavigateUrl.
                    linkNext.NavigateUrl = url;
                }

                // For page 1 the target is p=2, the same value the third block computes next.
                if (NPage == 1)
                {
                    if (Request["cptag"] != null || Request["cpcat"] != null)
                    {
                        if (Request["cptag"] != null)
                        {
                            filterParam = "cptag=";
                            filterValue = Request["cptag"];
                        }
                        else
                        {
                            filterParam = "cpcat=";
                            filterValue = Request["cpcat"];
                        }

                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage + 1) + "&" + filterParam + filterValue);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage + 1), filterParam + filterValue);
                        }
                    }
                    else if (Request["month"] != null || Request["year"] != null)
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage + 1) + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage + 1) + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                    }
                    else
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p="+(NPage+1));
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage + 1));
                        }
                    }
                    linkNext.NavigateUrl = url;
                }

                // Always true here, so this NPage+1 target overrides the two blocks above.
                if (NPage < TotPages || NPage > 1)
                {
                    // Filter precedence is the same as for every other link, so previous and next
                    // carry the same tag, category or month/year filter.
                    if (Request["cptag"] != null || Request["cpcat"] != null)
                    {
                        if (Request["cptag"] != null)
                        {
                            filterParam = "cptag=";
                            filterValue = Request["cptag"];
                        }
                        else
                        {
                            filterParam = "cpcat=";
                            filterValue = Request["cpcat"];
                        }

                        if (!objView1.AbsoluteUrl)
                        {
                            // Example: NPage 4 with cptag=x gives p=5&cptag=x. On the last page
                            // NPage+1 is past the page count, but pnlNext is hidden there.
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage + 1) + "&" + filterParam + filterValue);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage + 1), filterParam + filterValue);
                        }
                    }
                    else if (Request["month"] != null || Request["year"] != null)
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage + 1) + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage + 1) + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                    }
                    else
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            // Example: 30 pages, no filter: NPage 9 gives p=10 and NPage 10 gives
                            // p=11.
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + (NPage + 1));
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + (NPage + 1));
                        }
                    }
                    linkNext.NavigateUrl = url;
                }

                // Like the other arrows, linkNext is added whether or not pnlNext is visible.
                pnlNext.Controls.Add(linkNext);

                // ------------------------------------------------

                // -------------- Last-Link -----------------------

                HyperLink linkLast = new HyperLink();
                // The ID is fixed, so each call adds a single linkLast to pnlLast.
                linkLast.ID = "linkLast";

                // The last-link is hidden once the current page is within ten of the last page.
                // Otherwise it shows "..." when the list is capped, or ">|" when all pages fit.
                if (allPages > 9)
                {
                    // Example: 30 pages and NPage 5 give 15 < 30, so "..." shows; 12 pages and
                    // NPage 3 give 13 >= 12, which hides it. With exactly 10 pages it is always
                    // hidden, because NPage + 10 is at least 11.
                    if (NPage + 10 >= allPages)
                    {
                        linkLast.Visible = false;
                    }
                    else
                    {
                        linkLast.Text = "...";
                    }
                }
                else
                {
                    // With nine pages or fewer every page is already a numbered link, and ">|"
                    // jumps to the last of them.
                    linkLast.Text = ">|";
                }

                // With a capped window the last-link jumps to lastLinkPage, which is ten ahead
                // or the real last page. Otherwise it jumps to the window end.
                if (allPages > 10)
                {
                    // Example: 30 pages and NPage 5 give p=11, the first page past the 1 to 10
                    // window; 25 pages and NPage 20 give p=25, though that link is hidden by the
                    // test above.
                    if (Request["cptag"] != null || Request["cpcat"] != null)
                    {
                        if (Request["cptag"] != null)
                        {
                            filterParam = "cptag=";
                            filterValue = Request["cptag"];
                        }
                        else
                        {
                            filterParam = "cpcat=";
                            filterValue = Request["cpcat"];
                        }

                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + lastLinkPage + "&" + filterParam + filterValue);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + lastLinkPage, filterParam + filterValue);
                        }
                    }
                    else if (Request["month"] != null || Request["year"] != null)
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + lastLinkPage + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + lastLinkPage + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                    }
                    else
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p="+lastLinkPage);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + lastLinkPage);
                        }
                    }
                }
                else
                {
                    // With ten pages or fewer TotPages was never narrowed, so p=TotPages is the
                    // real last page. Example: 7 pages give p=7, the same target as the last
                    // numbered link.
                    if (Request["cptag"] != null || Request["cpcat"] != null)
                    {
                        if (Request["cptag"] != null)
                        {
                            filterParam = "cptag=";
                            filterValue = Request["cptag"];
                        }
                        else
                        {
                            filterParam = "cpcat=";
                            filterValue = Request["cpcat"];
                        }

                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p=" + TotPages + "&" + filterParam + filterValue);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + TotPages, filterParam + filterValue);
                        }
                    }
                    else if (Request["month"] != null || Request["year"] != null)
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p="+TotPages+"&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + TotPages + "&year=" + Request["year"] + "&month=" + Request["month"]);
                        }
                    }
                    else
                    {
                        if (!objView1.AbsoluteUrl)
                        {
                            url = Helper.RelativeURL(TabId, PortalSettings, "", "p="+TotPages);
                        }
                        else
                        {
                            url = DotNetNuke.Common.Globals.NavigateURL((TabId), false, PortalSettings, "", "", "", "p=" + TotPages);
                        }
                    }
                    
                }
                // Every branch above assigns url, so the value built for the next-link never
                // reaches this link.
                linkLast.NavigateUrl = url;
                // Added even when linkLast or pnlLast is hidden, as with the other arrow links.
                pnlLast.Controls.Add(linkLast);

                // ------------------------------------------------


            }
            else
            {
                // With one page or fewer, nothing is built. Both the list and the numbered panel
                // are hidden, while the arrow panels keep the visibility set at the start.
                pnlList.Visible = false;
                // A count of zero or below lands here as well, and is handled the same way as a
                // single page.
                pnlPages.Visible = false;
            }
        }
    }



}
