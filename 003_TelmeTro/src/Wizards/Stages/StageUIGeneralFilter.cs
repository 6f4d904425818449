using DraraVan.Connectors;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Filter stage for Lists without a page of their own (announcements, discussions, ...): created by and keywords.
    /// </summary>
    public class StageUIGeneralFilter : StageUIDocFilter
    {
        public StageUIGeneralFilter(BaseSyncDefStage stageModel)
            : base(stageModel, List.ListTypes.Generic)
        {
        }
    }
}
