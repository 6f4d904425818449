/*
 * Base UI for filter stages, which keeps a list of filter controls and moves a Query between them
 * and the sync definition. Loading reads the definition's query into every control. Saving
 * validates entries, builds a fresh Query from the enabled controls that hold a filter, and stores
 * it back. When a subclass sets _retrieveChoicesFromSP, a choices retriever is created at UI
 * initialization and rerun before the stage is shown whenever the sites or the list type have
 * changed.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TelmeTro.Data;
using DraraVan;
using DraraVan.Connectors;
using TelmeTro.Commands;
using TelmeTro.Filter_Components;

namespace TelmeTro.Wizards.Stages
{
    public partial class BaseFilterStageUI : BaseSyncDefStageUI
    {
        protected Query _spQuery;           
        protected DraraVan.Connectors.List.ListTypes _listType;        
        protected bool _retrieveChoicesFromSP;
        protected SPChoicesRetriever _choicesRetriever;

        /// <summary>
        /// Controls are kept in the order they were added, which is the order they load from and
        /// save into the query.
        /// </summary>
        protected List<IUIFilter> _filterControls = new List<IUIFilter>();

        public BaseFilterStageUI() : base()
        {
            InitializeComponent();            
        }

        public BaseFilterStageUI(BaseSyncDefStage stageModel) : base(stageModel)
        {            
            InitializeComponent();                     
        }

        protected override void initializeUI()
        {

            // Created only for subclasses that set _retrieveChoicesFromSP before initialization;
            // prepareStageUI relies on it existing in that case.
            if(_retrieveChoicesFromSP)
                intializeChoiceRetriever();

            base.initializeUI();
        }

        protected void intializeChoiceRetriever()
        {
            // The null check means repeated initialization keeps the existing retriever instead of
            // creating another.
            if ((_choicesRetriever == null) && _retrieveChoicesFromSP)
            {              
                _choicesRetriever = new SPChoicesRetriever(_listType);
            }            
        }

        protected void addFilterControl(IUIFilter filterControl)
        {
            // Each control is initialized before it joins the list, so loading and saving never
            // reach an uninitialized control.
            filterControl.InitializeUI();
            _filterControls.Add(filterControl);
        }

        public SPChoicesRetriever ChoicesRetriever
        {
            get
            {
                return (_choicesRetriever);
            }

            set
            {
                _choicesRetriever = value;
            }
        }

        public bool UpdateSpQueryAndSummary()
        {
            return (updateSpQueryAndSummary());
        }

        public override bool UIToModel()
        {            
            return (uiToModel());
        }

        public bool EntriesAreValid()
        {
            return (entriesAreValid());
        }

        protected virtual bool updateSpQueryAndSummary()
        {
            bool isOkay = true;
            try
            {                
                // A new Query each time means filters removed in the UI do not linger from an
                // earlier save; any exception is reported and makes the result false.
                _spQuery = new Query();              
                
                applyFilterControlsToQuery(_spQuery);                                                

            }
            catch (Exception e)
            {
                isOkay = false;
                ErrorHandling.HandleException(e);
            }

            return isOkay;
        }               

        protected virtual int applyFilterControlsToQuery(Query spQuery)
        {
            // loop through the filter controls
            foreach(IUIFilter filterControl in _filterControls)
            {
                // Disabled controls and controls without a filter add nothing to the query.
                if ((filterControl.IsEnabled) && (filterControl.HasFilter))
                    filterControl.Save(spQuery);
            }

            return 0;
        }

        private void applyFilterControlToQuery(IUIFilter filterControl, Query spQuery)
        {            
            if (filterControl.HasFilter)
                filterControl.Save(spQuery);
        }

        protected override void modelToUI()
        {
            // Initializes lazily so the controls exist before the query is loaded, even if the
            // Load event has not run yet.
            if (!_initialized)
            {
                initializeUI();
            }

            _spQuery = _stageModel.SyncDefinition.GetQuery();
           
            // loop through the controls
            foreach (IUIFilter filterControl in _filterControls)
            {
                filterControl.LoadQuery(_spQuery);
            }
            
        }

        protected override bool prepareStageUI()
        {
           if (_retrieveChoicesFromSP && (_stageModel.SyncDefinition.SiteConnections != null))
            {
                // refresh or initialize                 
                if ((_choicesRetriever.SiteConnections == null) ||
                    ((!_choicesRetriever.SiteConnections.Equals(_stageModel.SyncDefinition.SiteConnections)) || 
                        (_choicesRetriever.ListType!=_listType)))
                {
                    // Reruns the retriever only when it has no connections yet, its connections do
                    // not Equal the definition's, or its list type differs; revisiting the stage
                    // with unchanged sites and type skips Execute.
                    _choicesRetriever.ListType = _listType;
                    _choicesRetriever.SiteConnections = _stageModel.SyncDefinition.SiteConnections;                    
                    _choicesRetriever.Execute();
                }
            }

            base.prepareStageUI();            
            return (true);
        }

        protected override bool uiToModel()
        {                     

            // Invalid entries leave the stored query untouched and return false.
            if (entriesAreValid())
            {
                updateSpQueryAndSummary();                                
                _stageModel.SyncDefinition.SetQuery(_spQuery);                
                return (true);
            }
                
            return (false);
        }

        protected virtual bool entriesAreValid()
        {
            return (true);
        }

        protected override void dispose()
        {
            base.dispose();
            
            // The retriever is released before the filter controls; its errors are logged inside
            // disposeChoicesRetriever, so the controls are still disposed.
            disposeChoicesRetriever();
            
            foreach(IUIFilter filter in _filterControls)
            {
                filter.Dispose();
            }
        }

        private void disposeChoicesRetriever()
        {
            try
            {
                if (_choicesRetriever != null)
                {
                    _choicesRetriever.Dispose(); 
                    _choicesRetriever = null;                   
                }
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disposing choice retriever.");
            }

        }
    }
}
