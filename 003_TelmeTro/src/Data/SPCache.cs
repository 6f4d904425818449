using System;
using System.Collections.Generic;
using DraraVan.Connectors;

namespace TelmeTro.Data
{
    /// <summary>
    /// The SharePoint lists a refresh has read, with their schemas and items, by site URL and list
    /// ID, so that writing a topic back to its item needs no second read. A list read again
    /// replaces the one held.
    /// </summary>
    public class SPCache
    {
        private readonly Dictionary<string, List> _lists = new Dictionary<string, List>(StringComparer.OrdinalIgnoreCase);

        private static string getKey(string siteUrl, string listID)
        {
            return (siteUrl ?? "").TrimEnd('/') + "|" + listID;
        }

        public void AddSPList(List spList)
        {
            lock (_lists)
            {
                _lists[getKey(SPUtils.GetSiteUriString(spList.Container as Site), spList.ID)] = spList;
            }
        }

        public List GetSPList(string siteUrl, string listID)
        {
            List spList;
            lock (_lists)
            {
                _lists.TryGetValue(getKey(siteUrl, listID), out spList);
            }
            return spList;
        }

        public Item GetSPItem(string siteUrl, string listID, string itemID)
        {
            List spList = GetSPList(siteUrl, listID);
            return spList == null ? null : spList.FindItem(itemID);
        }
    }
}
