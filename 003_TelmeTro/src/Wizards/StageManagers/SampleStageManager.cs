/*
 * Creates two wizard stages, StageEnterName and StageEnterSiteURL, wraps each in a UI object built
 * over it, and registers both pairs with the base manager in initializeStages. The other hooks do
 * no work, and prepareStage lets every stage be entered.
 */
using TelmeTro.Wizards.Stages;

namespace TelmeTro.Wizards.StageManagers
{
    public class SampleStageManager : BaseStageManager
    {
        private object      _myData;
        StageEnterName      _stageEnterName = null;
        StageEnterSiteURL   _stageEnterURL  = null;
        StageUIEnterName    _stageUIEnterName = null;
        StageUIEnterSiteURL _stageUIEnterUrl  = null;

        #region Properties
        public object MyData
        {
            get{ return _myData; }
            set{ _myData = value; }
        }
        #endregion

        public SampleStageManager()
        {
        }

        private void createStages()
        {
            _stageEnterName    = new StageEnterName();
            _stageUIEnterName  = new StageUIEnterName(_stageEnterName);
            _stageEnterURL      = new StageEnterSiteURL();
            _stageUIEnterUrl    = new StageUIEnterSiteURL(_stageEnterURL);
        }

        /// <summary>
        /// createStages must run before addStage, since until then all four stage fields are null.
        /// </summary>
        protected override void initializeStages()
        {
            createStages();
            this.addStage(_stageEnterName,      _stageUIEnterName, BaseWizardStage.StageFlags.None);
            this.addStage(_stageEnterURL,       _stageUIEnterUrl,  BaseWizardStage.StageFlags.Stage0);
        }

        protected override void loadStageData()
        {
        }

        protected override void initializeData()
        {
        }

        protected override void finishStages()
        {
        }

        /// <summary>
        /// Returning true for any index means this manager never refuses entry to a stage.
        /// </summary>
        protected override bool prepareStage(int stageIndex)
        {
            return true;
        }
    }
}
