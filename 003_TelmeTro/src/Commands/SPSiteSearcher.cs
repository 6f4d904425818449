using System;
using System.Collections.Generic;
using DraraVan.Connectors;
using TelmeTro.Data;

namespace TelmeTro.Commands
{
    /// <summary>
    /// Searches one site for a search map part: the items of the definition's object types (on the
    /// site and, when the definition says so, its sub-sites) that match its query. The site is read
    /// as a site synchronizer does, but the items are gathered in SearchResults instead of being
    /// written to topics.
    /// </summary>
    public class SPSiteSearcher : SPCommand
    {
        private Site _spSite;
        private SPSiteSynchronizer _siteReader;
        private List<Item> _searchResults = new List<Item>();

        public SPSiteSearcher(Site spSite, MMRefreshContext refreshContext, string reporterKeyPath, ref CommandErrors errors)
            : base(reporterKeyPath, ref errors)
        {
            _logCmdNamd = "SITESRCH";
            _operation = CommandErrors.SPOperation.SearchSite;
            _spSite = spSite;
            _spContext = new SharePointContext(spSite);
            _commandName = Utils.StringFormat(Res.Operation_RefreshMapPart, spSite.DisplayName);
            _siteReader = new SPSiteSynchronizer(spSite, refreshContext, NestedActivityReporter.AppendKey(reporterKeyPath, _reporterKey), ref _errors);
            _siteReader.CollectedItems = _searchResults;
            _siteReader.ExecutionFinished += siteReader_ExecutionFinished;
        }

        public Site SPSite
        {
            get { return _spSite; }
        }

        public List<Item> SearchResults
        {
            get { return _searchResults; }
        }

        protected override bool startExecution()
        {
            base.startExecution();
            return _siteReader.Execute();
        }

        private void siteReader_ExecutionFinished(object sender)
        {
            endExecution(_siteReader.Result);
        }

        protected override bool cancelOperation()
        {
            bool result = !_siteReader.IsExecuting || _siteReader.Cancel();
            return base.cancelOperation() && result;
        }

        protected override void dispose()
        {
            base.dispose();
            if (_siteReader != null)
            {
                _siteReader.Dispose();
                _siteReader = null;
            }
        }
    }
}
