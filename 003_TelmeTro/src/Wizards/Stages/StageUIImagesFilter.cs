using DraraVan.Connectors;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Filter stage for Pictures: created by and keywords.
    /// </summary>
    public class StageUIImagesFilter : StageUIDocFilter
    {
        public StageUIImagesFilter(BaseSyncDefStage stageModel)
            : base(stageModel, List.ListTypes.Images)
        {
        }
    }
}
