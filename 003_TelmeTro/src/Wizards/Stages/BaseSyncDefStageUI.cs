/*
 * Stage UI bound to a sync-definition stage, storing the model as that typed subclass and
 * returning it as the stage model; the parameterless constructor leaves it null.
 */
using System.Windows.Forms;

namespace TelmeTro.Wizards.Stages
{
    public partial class BaseSyncDefStageUI : BaseWizardStageUI
    {
        protected BaseSyncDefStage _stageModel;

        public BaseSyncDefStageUI()
            : base()
        {
        }
        
        public BaseSyncDefStageUI(BaseSyncDefStage stageModel)
            : base(stageModel)
        {      
            _stageModel = stageModel;            
        }

        protected override BaseWizardStage getStageModel()
        {            
            return _stageModel;
        }
    }
}
