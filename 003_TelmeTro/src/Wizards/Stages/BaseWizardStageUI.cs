/*
 * Base UI control for a wizard stage, kept in step with its stage model in both directions.
 * ModelToUI copies model data into the controls, and UIToModel writes user entries back and
 * rechecks completion; two flags stop each direction from echoing into the other. The model's
 * DataUpdated event reloads the UI unless a write is in progress. Subclass input handlers call
 * handleDataEntry to save, and that call is ignored while a load is running.
 */
using System;
using System.Windows.Forms;

namespace TelmeTro.Wizards.Stages
{
    public partial class BaseWizardStageUI : UserControl, IDisposable
    {
        /// <summary>
        /// Set during UIToModel so a DataUpdated raised by the write does not reload the UI
        /// mid-save.
        /// </summary>
        private bool _ignoreModelUpdates;
        /// <summary>
        /// Set during ModelToUI so control events triggered by loading do not write back to the
        /// model.
        /// </summary>
        private bool _ignoreUIEvents;
        protected bool _initialized;
        protected BaseWizardStage _baseModel;

        public BaseWizardStageUI()
        {
        }

        public BaseWizardStageUI(BaseWizardStage stageModel)
        {                       
            // InitializeComponent also wires the Load event to initializeUI.
            InitializeComponent();            
            _baseModel = stageModel;            
            _baseModel.DataUpdated += new BaseWizardStage.DataUpdatedEventHandler(_baseModel_DataUpdated);
        }


        protected virtual void initializeUI()
        {
            _initialized = true;            
        }

        public bool IgnoreModelUpdates
        {
            get
            {
                return _ignoreModelUpdates;
            }

            set
            {
                _ignoreModelUpdates = value;
            }
        }

        public void InitializeUI()
        {
            initializeUI();
        }

        public virtual void ModelToUI()
        {            
            try
            {
                // The finally block clears the flag even when loading throws, so later user input
                // is still saved.
                _ignoreUIEvents = true;
                modelToUI();
            }
            finally
            {
                _ignoreUIEvents = false;                
            }
        }

        public BaseWizardStage StageModel
        {
            get
            {
                return getStageModel();
            }
        }

        protected virtual void modelToUI()
        {            
        }

        protected virtual BaseWizardStage getStageModel()
        {
            return null;
        }

        public virtual bool UIToModel()
        {
            bool isOkay = true;
            try
            {
                try
                {
                    // Before initialization nothing is written and the result is false.
                    if (_initialized)
                    {
                        _ignoreModelUpdates = true;

                        isOkay = uiToModel();
                        // Completion is rechecked after the write whatever uiToModel returned.
                        _baseModel.CheckCompleted();
                    }
                    else
                    {
                        isOkay = false;
                    }

                    
                }
                catch (Exception e)
                {
                    // Errors from the write or the completion check are logged and reported as
                    // false rather than thrown.
                    Logging.LogException(e, "Error in UIToModel");
                    isOkay = false;
                }
            }
            finally
            {
                _ignoreModelUpdates = false;
            }

            return isOkay;
        }

        private void BaseWizardStageUI_Load(object sender, EventArgs e)
        {
            initializeUI();
        }

        private void _baseModel_DataUpdated(object Sender)
        {
            if (!_ignoreModelUpdates)
                ModelToUI();
        }

        public virtual void Show()
        {
            Visible = true;            
        }

        public virtual void Hide()
        {
            Visible = false;
        }

        public void Dispose()
        {
            try
            {
                dispose();
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disposing of Wizard Stage UI.");
            }
        }

        public bool Prepare()
        {
            return (prepareStageUI());
        }

        protected virtual bool prepareStageUI()
        {
            // By default, preparing a stage just reloads the UI from the model.
            ModelToUI();
            return (true);
        }

        protected virtual void dispose()
        {            
        }


        protected void handleDataEntry()
        {
            try
            {
                if (!_ignoreUIEvents)
                    UIToModel();
            }
            catch (Exception e)
            {
                // Errors are passed to ErrorHandling instead of escaping the control's event
                // handler.
                ErrorHandling.HandleException(e,"",true);                
            }                  
        }

        protected virtual bool uiToModel()
        {            
            return (true);
        }
    }
}
