using DraraVan.Connectors;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Filter stage for Links: created by and keywords.
    /// </summary>
    public class StageUILinksFilter : StageUIDocFilter
    {
        public StageUILinksFilter(BaseSyncDefStage stageModel)
            : base(stageModel, List.ListTypes.Hyperlinks)
        {
        }
    }
}
