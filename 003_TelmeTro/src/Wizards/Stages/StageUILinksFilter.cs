using System.Collections.Generic;
using DraraVan.Connectors;
using TelmeTro.Filter_Components;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Filter stage for Links: created by and keywords.
    /// </summary>
    public partial class StageUILinksFilter : BaseFilterStageUI
    {
        public StageUILinksFilter(BaseSyncDefStage stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            loadResources();

            _listType = List.ListTypes.Hyperlinks;
            _retrieveChoicesFromSP = false;
        }

        void loadResources()
        {
            lblCreatedBy.Text = Res.Filter_CreatedBy;
        }

        protected override void initializeUI()
        {
            base.initializeUI();

            _filterControls = new List<IUIFilter>();

            addFilterControl(filterUICreatedBy);
            addFilterControl(filterUIKeywordsSimple);
        }
    }
}
