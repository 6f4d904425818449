/*
 * Composite filter page that holds one filter page per list type, stacks them all docked to fill
 * this control, and shows one at a time. The list type comes from the first object type of the
 * sync definition. selectFilterType hides every page, records that type and then shows the
 * matching one. Validation, model transfer, query update and preparation are each forwarded to the
 * page picked by getActiveFilterStage, while initialization and disposal reach all eight pages.
 */
using System.Windows.Forms;
using static DraraVan.Connectors.List;

namespace TelmeTro.Wizards.Stages
{
    public partial class StageUIMultiTypeFilter : BaseFilterStageUI
    {
        /// <summary>
        /// The eight pages are created once in the constructor, and every later method here
        /// dereferences them without a null check.
        /// </summary>
        StageUICalendarFilterRanges _calendarFilter = null;
        StageUITasksFilter _taskFilter = null;
        StageUIDocFilter _documentsFilter = null;
        StageUIIssuesFilter _issuesFilter = null;
        StageUIImagesFilter _imagesFilter = null;
        StageUILinksFilter _linksFilter = null;
        StageUIGeneralFilter _generalFilter = null;
        StageUICustomListFilter _customFilter = null;
        /// <summary>
        /// Holds the enum's default value until selectFilterType first runs.
        /// </summary>
        ListTypes _activeFilterType;

        //
        // ctor()
        //
        public StageUIMultiTypeFilter(BaseSyncDefStage stageModel) : base(stageModel)
        {
            InitializeComponent();
            // Set to false for this container; the issues page sets the flag to true on itself.
            _retrieveChoicesFromSP = false;
            // Runs in the constructor so that the pages exist before any wizard hook reaches them.
            addFilterStageUIs(stageModel);
        }

        //
        // selectFilterType()
        //
        void selectFilterType(ListTypes type)
        {
            // All eight pages are hidden and disabled first, so only one page stays visible after
            // the switch, even when the type has not changed.
            disableFilterStage(_calendarFilter);
            disableFilterStage(_documentsFilter);
            disableFilterStage(_generalFilter);
            disableFilterStage(_customFilter);
            disableFilterStage(_imagesFilter);
            disableFilterStage(_linksFilter);
            disableFilterStage(_issuesFilter);
            disableFilterStage(_taskFilter);

            _activeFilterType = type;
            BaseFilterStageUI filter = getActiveFilterStage();
            enableFilterStage(filter);
        }

        //
        // disableFilterStage(stage)
        //
        void disableFilterStage(BaseFilterStageUI stage)
        {
            stage.Visible = false;
            stage.Enabled = false;
        }

        //
        // enableFilterStage(stage)
        //
        void enableFilterStage(BaseFilterStageUI stage)
        {
            stage.Visible = true;
            stage.Enabled = true;
            // All pages fill the same area, so bringing this one to the front keeps it above its
            // hidden siblings.
            stage.BringToFront();
        }

        //
        // addFilterStageUIs()
        //
        void addFilterStageUIs(BaseSyncDefStage stageModel)
        {
            // Each page gets the same stageModel, so all of them work on one shared model.
            _calendarFilter = new StageUICalendarFilterRanges(stageModel);
            addFilterStageUI(_calendarFilter);

            _taskFilter = new StageUITasksFilter(stageModel);
            // Tasks and issues pages both show their assigned-to filter; the flag is set before
            // their initializeUI runs, which hides the filter when the flag is false.
            _taskFilter.IncludeAssignedTo = true;
            addFilterStageUI(_taskFilter);

            _issuesFilter = new StageUIIssuesFilter(stageModel);
            _issuesFilter.IncludeAssignedTo = true;
            addFilterStageUI(_issuesFilter);

            _documentsFilter = new StageUIDocFilter(stageModel);
            addFilterStageUI(_documentsFilter);

            _imagesFilter = new StageUIImagesFilter(stageModel);
            addFilterStageUI(_imagesFilter);

            _linksFilter = new StageUILinksFilter(stageModel);
            addFilterStageUI(_linksFilter);

            _generalFilter = new StageUIGeneralFilter(stageModel);
            addFilterStageUI(_generalFilter);

            _customFilter = new StageUICustomListFilter(stageModel);
            addFilterStageUI(_customFilter);
        }

        //
        // addFilterStageUI()
        //
        void addFilterStageUI(Control stageControl)
        {
            this.Controls.Add(stageControl);
            // Docking to fill makes every page take the whole client area, stacked over one
            // another.
            stageControl.Dock = DockStyle.Fill;
        }

        //
        // getActiveFilterStage()
        //
        BaseFilterStageUI getActiveFilterStage()
        {
            // The checks run in order. For example, Hyperlinks gives _linksFilter, Unknown gives
            // _customFilter, and any type not listed falls through to _generalFilter.
            if (_activeFilterType == ListTypes.Calendar)
                return _calendarFilter;
            if (_activeFilterType == ListTypes.Tasks)
                return _taskFilter;
            if (_activeFilterType == ListTypes.Issues)
                return _issuesFilter;
            if (_activeFilterType == ListTypes.Documents)
                return _documentsFilter;
            if (_activeFilterType == ListTypes.Images)
                return _imagesFilter;
            if (_activeFilterType == ListTypes.Hyperlinks)
                return _linksFilter;
            if (_activeFilterType == ListTypes.Unknown)
                return _customFilter;

            return _generalFilter;
        }


        /////////////////////////////
        //
        // !Overridden Parent Methods
        //
        /////////////////////////////

        //
        // initializeUI()
        //
        protected override void initializeUI()
        {
            base.initializeUI();
            // Every page is initialized, not just the active one, so each page has already run
            // initializeUI by the time it can be selected.
            _customFilter.InitializeUI();
            _generalFilter.InitializeUI();
            _taskFilter.InitializeUI();
            _calendarFilter.InitializeUI();
            _issuesFilter.InitializeUI();
            _documentsFilter.InitializeUI();
            _imagesFilter.InitializeUI();
            _linksFilter.InitializeUI();
        }

        //
        // updateSpQueryAndSummary()
        //
        protected override bool updateSpQueryAndSummary()
        {
            // Only the visible page is asked to build the query and summary; the hidden pages are
            // not consulted.
            return getActiveFilterStage().UpdateSpQueryAndSummary();
        }

        //
        // modelToUI()
        //
        protected override void modelToUI()
        {
            // The type is selected again from the model before loading, so the page shown matches
            // the current first entry of ObjectTypes.
            selectFilterType(_stageModel.SyncDefinition.ObjectTypes[0]);
            getActiveFilterStage().ModelToUI();
        }

        //
        // uiToModel()
        //
        protected override bool uiToModel()
        {
            return getActiveFilterStage().UIToModel();
        }

        //
        // entriesAreValid()
        //
        protected override bool entriesAreValid()
        {
            return getActiveFilterStage().EntriesAreValid();
        }

        //
        // prepareStageUI()
        //
        protected override bool prepareStageUI()
        {
            // Preparation selects the type again as well, so the page prepared follows the first
            // object type even if modelToUI did not run first.
            selectFilterType(_stageModel.SyncDefinition.ObjectTypes[0]);
            return getActiveFilterStage().Prepare();
        }

        //
        // dispose()
        //
        protected override void dispose()
        {
            // All eight pages are disposed, including the hidden ones.
            _taskFilter.Dispose();
            _calendarFilter.Dispose();
            _issuesFilter.Dispose();
            _documentsFilter.Dispose();
            _imagesFilter.Dispose();
            _linksFilter.Dispose();
            _generalFilter.Dispose();
            _customFilter.Dispose();
        }
    }
}
