using System.Collections.Generic;

using Microsoft.Win32;

namespace TelmeTro.Utilities
{
    /// <summary>
    /// The SharePoint sites a SharePoint server has published to this user's desktop. The server
    /// keeps them in the user's registry hive, one key a link (grouped under the publishing site)
    /// with the link's address as its Url value.
    /// </summary>
    public static class PublishedLinks
    {
        public const string PublishedLinksKey = @"Software\Microsoft\Office\12.0\Common\Server Links\Published";
        private const string UrlValueName = "Url";

        /// <summary>
        /// Every Url under the published links key, in key order; empty when nothing is published.
        /// </summary>
        public static List<string> SharePointLinks
        {
            get
            {
                List<string> links = new List<string>();
                using (RegistryKey publishedKey = Registry.CurrentUser.OpenSubKey(PublishedLinksKey))
                {
                    if (publishedKey != null)
                    {
                        addLinks(publishedKey, links);
                    }
                }
                return links;
            }
        }

        private static void addLinks(RegistryKey key, List<string> links)
        {
            string url = key.GetValue(UrlValueName) as string;
            if (!Utils.IsBlank(url))
            {
                links.Add(url);
            }
            foreach (string subKeyName in key.GetSubKeyNames())
            {
                using (RegistryKey subKey = key.OpenSubKey(subKeyName))
                {
                    addLinks(subKey, links);
                }
            }
        }
    }
}
