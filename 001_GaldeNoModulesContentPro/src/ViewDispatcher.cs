/*
 * Builds the list of content items a view shows by picking one of several data-access queries from
 * the view's settings and the request's filter values. The view's template supplies the field set
 * passed to every query, and the view's OrderField and OrderFilter set the sort. A category filter
 * on the view, a tag or category URL, or a month narrows the query. Without these, the view's
 * order field or a default sorted query is used. Each query also takes a social-group flag from
 * the view's SocialGroups setting and a group id parsed from a string.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Web;
using DotNetNuke.Common.Utilities;
using DotNetNuke.Entities.Portals;
using DotNetNuke.Entities.Users;
using DotNetNuke.Security;
using DotNetNuke.Services.Localization;
using DotNetNuke.Web.Api;
using galdeno.Modules.ContentPro.Components;

namespace galdeno.Modules.ContentPro
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using DotNetNuke.Common;
	using DotNetNuke.Entities.Modules;
	using DotNetNuke.Entities.Modules.Actions;
	using DotNetNuke.Framework;
	using DotNetNuke.Entities.Tabs;
	using DotNetNuke.UI.Utilities;
	using DotNetNuke.Web.Client;
	using DotNetNuke.Services.Exceptions;
	using DotNetNuke.Services.Localization;
	using DotNetNuke.Common.Utilities;
	using DotNetNuke.Entities.Users;
	using DotNetNuke.Security;
	using System.Web;
	using Microsoft.VisualBasic;
    using HtmlAgilityPack;
	using System.Collections.ObjectModel;
    using ContentPro.Components;
	using DotNetNuke.Services.FileSystem;
	using DataProvider = DotNetNuke.Data.DataProvider;

	public partial class View : ContentProModuleBase, IActionable
	{
		/// <summary>
		/// Returns null rather than an empty list when a tag or category URL is given but matches
		/// no category, so callers must check for null. MaxArticlesToReturn caps only the
		/// view-categories query and NumArtFor only the single-category queries. Month and year are
		/// passed on as strings.
		/// </summary>
		protected List<ContentData> GetListOfArticles(Views objView1, int MaxArticlesToReturn, int NumArtFor, string cptag, string cpcat, string month, string year, int p, string groupid)
		{
			Collection<RazorModel> items = new Collection<RazorModel>();

            
			var articles = new List<ContentData>();
			int sortFieldType;
			var article = new ContentController();
            var fv = new FieldsController();
   
			var objTemplateController = new TemplatesController();
            
			Templates objTemplate = GetTemplate(objView1.TemplateID);

			string templateName = objTemplate.TemplateName;
			var fieldset = objTemplate.FieldSetID;
			var objFieldSetController = new FieldSetController();


			string[][] fieldarr = new string[fv.Count(fieldset)][];

				
			if (objView1.CategoryOneFilter)
			{
				
				var fcc = new ViewCategoriesController();
			
				int i = 0;
				if (cptag != null || cpcat != null)
				{
				
					var objCatController = new CategoriesController();
					var objChildCat = new Categories();
					// A tag URL takes precedence over a category URL when both are given, and only
					// the first matching entry is used.
					if (cptag != null)
					{
						objChildCat = (from c in objCatController.GetTagsOrCategoriesByCatUrl(cptag, true)
									   select c).FirstOrDefault();
					}
					else
					{
						objChildCat = (from c in objCatController.GetTagsOrCategoriesByCatUrl(cpcat, false)
									   select c).FirstOrDefault();
					}
					if (objChildCat != null)
					{ 
						i = objChildCat.CatID;
						// The category query takes a table with one int column named CatID, so a
						// single category is wrapped as a one-row table. For example, CatID 7
						// gives one row holding 7.
						var Keepers1 = new DataTable();
						Keepers1.Columns.Add("CatID", typeof(int));
						Keepers1.Rows.Add(i);
                        var objVSC8 = new ViewSettingController();
						sortFieldType = Helper.GetSortFieldType(objView1.OrderField);
						// Convert.ToBoolean turns setting text such as "True" into the group flag.
						// Convert.ToInt32 turns a null groupid string into 0.
						articles = (from c in article.GetContentByCategorySortSP(Convert.ToBoolean(objVSC8.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), Keepers1, sortFieldType, fieldset, objView1.OrderField, objView1.OrderFilter, NumArtFor)
									select c).ToList();
					}
					else
					{
						articles = null;
					}

				}
				else
				{
					var objVSC10 = new ViewSettingController();
					sortFieldType = Helper.GetSortFieldType(objView1.OrderField);
					// With no tag or category in the request, the categories assigned to the view
					// itself form the filter table, and MaxArticlesToReturn limits the result.
					articles = (from c in article.GetContentByCategorySortSP(Convert.ToBoolean(objVSC10.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), fcc.GetCategoriesByView(objView1.ViewID), sortFieldType, fieldset, objView1.OrderField, objView1.OrderFilter, MaxArticlesToReturn)
								select c).ToList();
				}
			}
			else if (objView1.OrderField > 0)
			{
				var objVSC5 = new ViewSettingController();
				sortFieldType = Helper.GetSortFieldType(objView1.OrderField);
				// A positive OrderField without the category filter sorts by that field, with no
				// count limit passed.
				articles = (from c in article.GetContentByFieldSortSP(Convert.ToBoolean(objVSC5.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), sortFieldType, fieldset, objView1.OrderField, objView1.OrderFilter)
							select c).ToList();
			}
			else
			{
				// Only a non-null month selects the date query; year is passed as given, even when
				// null.
				if (month != null)
				{
					string monthName = month;
					string yearValue = year;

					var objVSC9 = new ViewSettingController();
					sortFieldType = Helper.GetSortFieldType(objView1.OrderField);
					articles = (from c in article.GetContentByDateCategorySortSP(Convert.ToBoolean(objVSC9.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), sortFieldType, fieldset, objView1.OrderField, objView1.OrderFilter, yearValue, monthName)
							   select c).ToList();
				}
				else
				{
					var vscGrpID = new ViewSetting();

					bool grpID = false;
					var objVSC6 = new ViewSettingController();
					// Here the group flag is true whenever the SocialGroups setting exists,
					// whatever its value. The group id comes straight from the request's groupid
					// parameter instead of the groupid argument.
					if (objVSC6.GetViewSettingByViewName(objView1.ViewID, "SocialGroups") != null)
						grpID = true;
					articles = (from c in article.GetArticlesDelSort(grpID, Convert.ToInt32(Request["groupid"]), fieldset, objView1.OrderField, objView1.OrderFilter)
								select c).ToList();
				}
				int i = 0;
				// The tag, category and month rules are applied again here, each case assigning
				// articles, with the default sorted query as the last case.
				if (cptag != null || cpcat != null)
				{
					
					var objCatController = new CategoriesController();
					var objChildCat = new Categories();
					if (cptag != null)
					{
						objChildCat = (from c in objCatController.GetTagsOrCategoriesByCatUrl(cptag, true)
									   select c).FirstOrDefault();
					}
					else
					{
						objChildCat = (from c in objCatController.GetTagsOrCategoriesByCatUrl(cpcat, false)

									   select c).FirstOrDefault();
					}
					if (objChildCat != null)
					{ 
						i = objChildCat.CatID;
						var Keepers1 = new DataTable();
						Keepers1.Columns.Add("CatID", typeof(int));
						Keepers1.Rows.Add(i);
						var objVSC4 = new ViewSettingController();
						sortFieldType = Helper.GetSortFieldType(objView1.OrderField);
						articles = (from c in article.GetContentByCategorySortSP(Convert.ToBoolean(objVSC4.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), Keepers1, sortFieldType, fieldset, objView1.OrderField, objView1.OrderFilter, NumArtFor)
									select c).ToList();
					}
					else
					{
						articles = null;
					}
	
				}
				else if (month != null)
				{
					
					string monthName = month;
					string yearValue = year;

					var objVSC3 = new ViewSettingController();
					sortFieldType = Helper.GetSortFieldType(objView1.OrderField);
					articles = (from c in article.GetContentByDateCategorySortSP(Convert.ToBoolean(objVSC3.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), sortFieldType, fieldset, objView1.OrderField, objView1.OrderFilter, yearValue, monthName)
								select c).ToList();
				}
				else
				{
					// This default query reads the flag from the setting's value and uses the
					// groupid argument, unlike the one above.
					var objVSC1 = new ViewSettingController();

					articles = (from c in article.GetArticlesDelSort(Convert.ToBoolean(objVSC1.GetViewSettingByViewName(objView1.ViewID, "SocialGroups").Value), Convert.ToInt32(groupid), fieldset, objView1.OrderField, objView1.OrderFilter)
								select c).ToList();
				
				}

				var objDDFilter = new List<ContentData>();


			}

			return articles;
		}

	}
}
