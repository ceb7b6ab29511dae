/*
 * Describes an item that gets a friendly URL and derives its lookup keys from the item type. Only
 * the type "content" is recognised, matched case-insensitively through ToLower.
 */
using System;
using System.Collections.Generic;

namespace galdeno.Modules.ContentPro.Components
{
	class FriendlyUrlInfoCol : List<FriendlyUrlInfo>
	{
	}

	class FriendlyUrlInfo
	{
		internal int ItemId { get; set; }
		internal string ItemType { get; set; }
		internal string UrlFragment1 { get; set; }
		internal string UrlFragment2 { get; set; }

		internal string ItemKey
		{
			get
			{
				return MakeKey(ItemType, ItemId);
			}
		}

        internal string QueryStringKey
        {
            get
            {
                return GetQueryStringKey(ItemType);
            }
        }

        /// <summary>
        /// Unknown types yield null here, unlike MakeKey, which yields an empty string.
        /// </summary>
        internal static string GetQueryStringKey(string itemType)
        {
            string key = null;
            switch (itemType.ToLower())
            {
                case "content":
                    key = "id";
                    break;
            }
            return key;
        }

        

		/// <summary>
		/// For ("Content", 42) this returns "g42"; any other type returns "", and a null type
		/// throws on ToLower.
		/// </summary>
		internal static string MakeKey(string itemType, int itemId)
		{
			string key = "";
			switch (itemType.ToLower())
			{
				case "content":
					key = "g" + itemId.ToString();
					break;
			}

			return key;
		}
	}

	
}
