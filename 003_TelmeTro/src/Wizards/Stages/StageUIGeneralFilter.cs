using System.Collections.Generic;
using DraraVan.Connectors;
using TelmeTro.Filter_Components;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Filter stage for Lists without a page of their own (announcements, discussions, ...): created by and keywords.
    /// </summary>
    public partial class StageUIGeneralFilter : BaseFilterStageUI
    {
        public StageUIGeneralFilter(BaseSyncDefStage stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            loadResources();

            _listType = List.ListTypes.Generic;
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
