/*
 * Filter stage UI that offers a created-by user filter and a keyword filter. The protected
 * constructor lets subclasses reuse the same layout for another list type. initializeUI registers
 * both controls, in tab order, as the stage's filter controls.
 */
using System.Collections.Generic;
using DraraVan.Connectors;
using TelmeTro.Filter_Components;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Filter stage for Documents: created by and keywords.
    /// </summary>
    public partial class StageUIDocFilter : BaseFilterStageUI
    {
        public StageUIDocFilter(BaseSyncDefStage stageModel)
            : this(stageModel, List.ListTypes.Documents)
        {
        }

        /// <summary>The same stage for another list type (StageUIGeneralFilter, StageUIImagesFilter, StageUILinksFilter).</summary>
        protected StageUIDocFilter(BaseSyncDefStage stageModel, List.ListTypes listType)
            : base(stageModel)
        {
            InitializeComponent();
            loadResources();

            // The list type is the only thing that differs between this stage and its subclasses.
            _listType = listType;
            _retrieveChoicesFromSP = false;
        }

        void loadResources()
        {
            lblCreatedBy.Text = Res.Filter_CreatedBy;
        }

        protected override void initializeUI()
        {
            base.initializeUI();

            // Replaces any earlier list before the two controls are added.
            _filterControls = new List<IUIFilter>();

            addFilterControl(filterUICreatedBy);
            addFilterControl(filterUIKeywordsSimple);
        }
    }
}
