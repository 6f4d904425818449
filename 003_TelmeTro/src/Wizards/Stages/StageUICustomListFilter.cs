using System.Collections.Generic;
using DraraVan.Connectors;
using TelmeTro.Commands;
using TelmeTro.Filter_Components;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Filter stage for Custom lists: a condition on any column of the chosen lists (their merged schema) and keywords.
    /// </summary>
    public partial class StageUICustomListFilter : BaseFilterStageUI
    {
        public StageUICustomListFilter(BaseSyncDefStage stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            loadResources();

            _listType = List.ListTypes.Unknown;
            _retrieveChoicesFromSP = false;
        }

        private SPSchemaRetriever _schemaRetriever = new SPSchemaRetriever();

        void loadResources()
        {

        }

        protected override void initializeUI()
        {
            base.initializeUI();

            _filterControls = new List<IUIFilter>();
            filterUIDynamic.SchemaRetriever = _schemaRetriever;

            addFilterControl(filterUIDynamic);
            addFilterControl(filterUIKeywordsSimple);
        }

        /// <summary>
        /// The columns offered are read again when the chosen lists changed.
        /// </summary>
        protected override bool prepareStageUI()
        {
            SortedList<string, List> spLists = (_stageModel as StageDefineFilter).SPLists;
            if (spLists != null && (_schemaRetriever.SPLists == null || _schemaRetriever.AreListsDifferent(spLists)))
            {
                _schemaRetriever.SPLists = spLists;
                _schemaRetriever.Execute();
            }
            return base.prepareStageUI();
        }

        protected override void dispose()
        {
            base.dispose();
            _schemaRetriever.Dispose();
        }
    }
}
