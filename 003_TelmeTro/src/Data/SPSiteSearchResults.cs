using System.Collections.Generic;
using DraraVan.Connectors;

namespace TelmeTro.Data
{
    /// <summary>
    /// The items a search found on one site, kept by the synchronizer until they are brought into
    /// the map part.
    /// </summary>
    public class SPSiteSearchResults
    {
        private Site _spSite;
        private List<Item> _items;

        public SPSiteSearchResults(Site spSite, List<Item> items)
        {
            _spSite = spSite;
            _items = items;
        }

        public Site SPSite
        {
            get { return _spSite; }
        }

        public List<Item> Items
        {
            get { return _items; }
        }
    }
}
