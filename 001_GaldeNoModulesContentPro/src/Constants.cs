/*
 * Names of the provider config settings read by ContentProUrlProvider, and per-portal cache key
 * formats in which {0} takes the portal id.
 */
namespace galdeno.Modules.ContentPro
{
    class Constants
    {
        internal const string UrlPathSettingName = "urlPath";
        internal const string HideContentProPathPageSettingName = "hideContentProPagePath";
        internal const string ContentProPageTabIdSettingName = "contentProPageTabId";

        internal const string FriendlyUrlIndexKey = "ContentPro_Urls_Portal_{0}";
        internal const string QueryStringIndexKey = "ContentPro_QueryString_Portal_{0}";
    }
}
