/*
 * Retrieves choice values for one SharePoint list type across a set of sites by chaining three
 * asynchronous steps on an Amalgam: TestConnections, then GetLists, then ReadSchemas. Each step's
 * completion handler is stored in a field, subscribed just before its call and started from the
 * previous step's handler, and the last one ends the command as successful. GetChoices reads from
 * that Amalgam afterwards, and disconnectGalvomex unsubscribes the stored handlers and drops it.
 * Sites come from the constructor, SPSites, or SiteConnections, whose URLs are turned into Site
 * objects.
 */
using System;
using System.Collections.Generic;
using DraraVan.Connectors;
using DraraVan.Utilities;

namespace TelmeTro.Commands
{
    public class SPChoicesRetriever : SPCommand
    {
        /// <summary>
        /// Built fresh on each startExecution and nulled by disconnectGalvomex. GetChoices returns
        /// null whenever it is absent.
        /// </summary>
        private Amalgam _choiceAmalgam;
        /// <summary>
        /// The delegate instances are kept so the same instance can be removed in the disconnect
        /// helpers. A null field means that step was never subscribed.
        /// </summary>
        private BaseConnector.DraraVanSharePointCallback _testConnectionsCompleted;
        private BaseConnector.DraraVanSharePointCallback _getListsCompleted;
        private BaseConnector.DraraVanSharePointCallback _readSchemaCompleted;
        private List<Site> _spSites;
        private SiteConnections.SPSiteConnections _siteConnections;
        private List.ListTypes _listType;

        public SPChoicesRetriever(List.ListTypes listType)
        {
            // Sites stay null here, so SPSites or SiteConnections has to be assigned before
            // execution, since startExecution enumerates them.
            initialize(null, listType);
        }

        public SPChoicesRetriever(SiteConnections.SPSiteConnections siteConnections, List.ListTypes listType)
        {
            createSites(siteConnections);
            // createSites has already filled _spSites, so initialize simply stores that same list
            // again.
            initialize(_spSites, listType);            
        }

        public SPChoicesRetriever(List<Site> spSites, List.ListTypes listType)
        {
            initialize(spSites, listType);
        }

        private void initialize(List<Site> spSites, List.ListTypes listType)
        {
            _logCmdNamd = "CHOICESRET";
            _listType = listType;
            _spSites = spSites;
            _commandName = Utils.StringFormat(Res.Operation_RetrieveChoices, _listType.ToString());
            _operation = CommandErrors.SPOperation.RetrieveChoices;                                                  
        }

        public SiteConnections.SPSiteConnections SiteConnections
        {
            get
            {
                return _siteConnections;
            }
            set
            {
                // Setting connections rebuilds the site list from scratch, replacing any list
                // given through SPSites.
                _siteConnections = value;
                createSites(_siteConnections);
            }
        }

        public List.ListTypes ListType
        {
            get
            {
                return _listType;
            }
            set
            {
                // Changing the type clears only the stored connections. The site list already
                // built from them is kept.
                if ( _listType != value )
                {
                    _siteConnections = null;
                    _listType = value;
                }
            }
        }

        public List<Site> SPSites
        {
            get
            {
                return _spSites;
            }
            set
            {
                _spSites = value;
            }
        }

        /// <summary>
        /// Returns null before execution has created the Amalgam, after disconnectGalvomex has
        /// dropped it, or when the lookup throws. The exception is logged, not rethrown.
        /// </summary>
        public List<string> GetChoices(string spProperty)
        {
            List<string> retVal = null;
            try
            {
                if (_choiceAmalgam != null)
                {
                    retVal = _choiceAmalgam.GetChoiceValues(spProperty);
                }
            }
            catch (System.Exception e)
            {
                Logging.LogException(e, "Error getting choices");
            }

            return retVal;
        }

        protected override bool startExecution()
        {
            bool retVal;
            try
            {                
                base.startExecution();
                
                // A new Amalgam is made per run, so choice data from an earlier run is not carried
                // over.
                _choiceAmalgam = new Amalgam();
                _choiceAmalgam.Filter = _listType;
                foreach (Site s in _spSites)
                {
                    _choiceAmalgam.Add(s);
                }
                _testConnectionsCompleted = _choiceAmalgam_TestConnectionsCompleted;
                _choiceAmalgam.TestConnectionsCompleted += _testConnectionsCompleted;
                // A false return is reported with an empty message, yet retVal still becomes true
                // because the start itself did not throw.
                if (!_choiceAmalgam.TestConnections())
                {
                    handleError("");
                }
                retVal = true;
            }
            catch (Exception e)
            {
                handleError(e.Message, null, true, false);
                retVal = false;
            }
            return retVal;  
        }

        protected override void disconnectGalvomex()
        {
            if (_choiceAmalgam != null)
            {
                // The three unsubscribes run before the Amalgam is dropped, since each helper
                // dereferences _choiceAmalgam. Each helper catches and logs its own failure, so
                // the others still run.
                disconnectTestConnections();
                disconnectGetLists();
                disconnectReadSchema();
                _choiceAmalgam = null;
            }
        }

        void _choiceAmalgam_TestConnectionsCompleted(object sender)
        {
            try
            {
                // Second step, run on TestConnections' completion. GetLists is subscribed and
                // started here, so the chain moves on only after connections are tested.
                _getListsCompleted = amalgam_GetListsCompleted;
                _choiceAmalgam.GetListsCompleted += _getListsCompleted;
                if (!_choiceAmalgam.GetLists())
                {
                    handleError("");
                }
            }
            catch (Exception e)
            {
                handleError(e.Message);
            }
        }

        void amalgam_GetListsCompleted(object sender)
        {
            try
            {
                // Third step, started from GetLists' completion.
                _readSchemaCompleted = amalgam_ReadSchemasCompleted;
                _choiceAmalgam.ReadSchemasCompleted += _readSchemaCompleted;
                if (!_choiceAmalgam.ReadSchemas())
                {
                    handleError("");
                }
            }
            catch (Exception e)
            {
                handleError(e.Message);
            }
        }

        void amalgam_ReadSchemasCompleted(object sender)
        {
            try
            {
                // Final step. Reaching here marks the whole chain successful, and GetChoices can
                // read values from this point.
                endExecution(CommandResult.Successful);
            }
            catch (Exception e)
            {
                handleError(e.Message);
            }
        }

        private void createSites(SiteConnections.SPSiteConnections siteConnections)
        {
            _spSites = new List<Site>();
            // Sites whose lookup returns null are dropped, so _spSites can hold fewer entries than
            // there are connections.
            foreach (SiteConnections.SPSiteConnection sc in siteConnections.Items)
            {
                Site s = SPUtils.GetGALVOMEXSite(TelmeTro.ErrorsAndReporting.GALVOMEXLogReporter.SubReporter, sc.SiteUrl);
                
                if (s != null)
                {
                    _spSites.Add(s);
                }
            }
        }

        /// <summary>
        /// Each disconnect helper assumes _choiceAmalgam is non-null; disconnectGalvomex checks this
        /// before calling them.
        /// </summary>
        private void disconnectTestConnections()
        {
            try
            {
                if (_testConnectionsCompleted != null)
                {
                    _choiceAmalgam.TestConnectionsCompleted -= _testConnectionsCompleted;
                    _testConnectionsCompleted = null;
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "disconnecting TestConnections in SPChoicesRetriever.");
            }
        }

        private void disconnectGetLists()
        {
            try
            {
                if (_getListsCompleted != null)
                {
                    _choiceAmalgam.GetListsCompleted -= _getListsCompleted;
                    _getListsCompleted = null;
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "disconnecting TestConnections in SPChoicesRetriever.");
            }
        }

        private void disconnectReadSchema()
        {
            try
            {
                if (_readSchemaCompleted != null)
                {
                    _choiceAmalgam.ReadSchemasCompleted -= _readSchemaCompleted;
                    _readSchemaCompleted = null;
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "disconnecting TestConnections in SPChoicesRetriever.");
            }
        }
        
    }
}
