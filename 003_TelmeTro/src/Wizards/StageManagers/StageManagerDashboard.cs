/*
 * Sets up a one-stage wizard whose only stage selects sites, paired with the UI built over it; no
 * data or finish hooks are overridden.
 */
using TelmeTro.Data;
using TelmeTro.Wizards.Stages;
using DraraVan.Connectors;
using DraraVan;
using System.Windows.Forms;

namespace TelmeTro.Wizards.StageManagers
{
    public class StageManagerDashboard : BaseSyncDefStageManager
    {
        StageSelectMultipleSites _stageSelectMultipleSites = null;
        StageUISelectOrCreateSites _stageUISelectSites = null;

        private SimpleTextBuilder summaryBuilder = new SimpleTextBuilder();
        public StageManagerDashboard()
        {
        }

        protected override void initializeStages()
        {
            // createStages must run before addStage, or both fields passed would still be null.
            createStages();
            this.addStage(_stageSelectMultipleSites, _stageUISelectSites, BaseWizardStage.StageFlags.None);
        }

        private void createStages()
        {
            _stageSelectMultipleSites = new StageSelectMultipleSites();
            _stageUISelectSites = new StageUISelectOrCreateSites(_stageSelectMultipleSites);
        }
    }
}
