/*
 * Base model for one wizard stage, tracking completion, position, summary text and display info,
 * and reporting changes through three events. Subclasses override calculateCompleted,
 * prepareStage, initializeStageInfo and dispose. CheckCompleted recomputes completion and raises
 * StatusChanged only when the value flips. For enabled stages, handleModelUpdate raises
 * DataUpdated and then rechecks completion, and ProcessAutoStage issues a one-shot SendToStage
 * request.
 */
using System;

namespace TelmeTro.Wizards.Stages
{
    public class BaseWizardStage : IDisposable
    {        
        /// <summary>
        /// Display data for a stage; because it is a struct, Info hands out a copy, so changes must
        /// go through _stageInfo.
        /// </summary>
        public struct StageInfo
        {
            private String _longTitle;
            private String _shortTitle;
            private String _details;
            private String _stageKey;

            public StageInfo(String shortTitle, String longTitle, String details, String stageKey)
            {
                _shortTitle = shortTitle;
                _longTitle = longTitle;
                _details = details;
                _stageKey = stageKey;
            }

            public String LongTitle
            {
                set
                {
                    _longTitle = value;
                }
                get
                {
                    return _longTitle;
                }
            }

            public String ShortTitle
            {
                set
                {
                    _shortTitle = value;
                }
                get
                {
                    return _shortTitle;
                }
            }

            public String Details
            {
                set
                {
                    _details = value;
                }
                get
                {
                    return _details;
                }
            }

            public String StageKey
            {
                set
                {
                    _stageKey = value;
                }
                get
                {
                    return _stageKey;
                }
            }
        }

        /// <summary>
        /// Values start at 1, so a default zero is none of these states.
        /// </summary>
        public enum StageState
        {
            Unavailable = 1, // cannot access this page
            Available = 2, // can access this page
            Current = 3 // current page
        }

        #region Events
        public delegate void DataUpdatedEventHandler(object Sender);
        public delegate void StatusChangedEventHandler(object Sender);
        public delegate void NavigateToStageEventHandler(object Sender, int stageIndex);

        /// <summary>
        /// DataUpdated is raised when an enabled stage reports a model change, StatusChanged when
        /// completion flips, and SendToStage to request navigation to another stage index.
        /// </summary>
        public event DataUpdatedEventHandler DataUpdated;
        public event StatusChangedEventHandler StatusChanged;
        public event NavigateToStageEventHandler SendToStage;
        #endregion Events 

        /// <summary>
        /// One bit per stage index, with Stage n equal to 2 to the power n, so masks combine with
        /// bitwise OR; for example Stage0 | Stage1 | Stage2 is 1 + 2 + 4 = 7.
        /// </summary>
        [Flags]
        public enum StageFlags
        {
            None = 0,
            Stage0 = 1,
            Stage1 = 2,
            Stage2 = 4,
            Stage3 = 8,
            Stage4 = 16,
            Stage5 = 32,
            Stage6 = 64,
            Stage7 = 128,
            Stage8 = 256,
            Stage9 = 512,
            Stage10 = 1024,
            Stage11 = 2048,
            Stage12 = 4096,
        }

        protected bool _isCompleted;
        protected StageFlags _stageEnabledMask;
        /// <summary>
        /// Stays -1 until an index is assigned through StageIndex.
        /// </summary>
        protected int _stageIndex = -1;
        protected StageInfo _stageInfo;
        protected string _summaryText = "";
        /// <summary>
        /// Defaults to false, so handleModelUpdate does nothing until Enabled is set.
        /// </summary>
        protected bool _enabled;
        protected bool _includeInSummary = true;
        /// <summary>
        /// -1 means no pending automatic jump; ProcessAutoStage consumes any other value.
        /// </summary>
        protected int _autoNextStage = -1;

        public BaseWizardStage()
        {
            // This virtual call runs a subclass override before the subclass constructor body, so
            // the override can rely only on field initializers.
            initializeStageInfo();           
        }

        public int AutoNextStage
        {
            get { return _autoNextStage; }
            set { _autoNextStage = value; }
        }

        public bool Enabled
        {
            get { return _enabled; }
            set
            {
                _enabled = value;                
            }
        }

        public bool IsCompleted
        {
            get
            {
                return (_isCompleted);
            }
        }

        public virtual bool IncludeInSummary
        {
            get
            {
                return _includeInSummary;
            }
            set
            {
                _includeInSummary = value;
            }
        }

        public virtual String SummaryText
        {
            get
            {
                return _summaryText;
            }
            set
            {
                _summaryText = value;
            }
        }
        public StageInfo Info
        {
            get
            {
                return (_stageInfo);
            }
        }

        public StageFlags StageEnabledMask
        {
            get
            {
                return _stageEnabledMask;
            }
            set
            {
                _stageEnabledMask = value;
            }
        }

        public int StageIndex
        {
            get
            {
                return _stageIndex;
            }
            set
            {
                _stageIndex = value;
            }
        }

        public void CheckCompleted()
        {
            // For example, with _isCompleted false and calculateCompleted returning true, the flag
            // becomes true and StatusChanged fires once; a second call with the same result fires
            // nothing.
            bool statusChanged = UpdateCompleted();
            if (statusChanged)
            {                
                fireStatusChanged();
            }
                
        }

        public void HandleModelUpdate()
        {
            handleModelUpdate();
        }              

        public void Dispose()
        {
            try
            {
                // Exceptions from a subclass dispose are logged instead of thrown, so Dispose
                // itself does not propagate them.
                dispose();
            }
            catch (Exception e)
            {
                Logging.LogException(e, "Error disposing of Wizard Stage UI.");
            }
        }       

        protected virtual bool prepareStage()
        {
            return (true);
        }

        public virtual bool UpdateCompleted()
        {            
            bool isCompleted = calculateCompleted();
            bool statusChanged = setCompleted(isCompleted);

            return (statusChanged);
        }

        private bool setCompleted(bool isCompleted)
        {
            bool statusChanged = false;

            // Only a real change counts, which keeps CheckCompleted from raising duplicate events.
            if (isCompleted != _isCompleted)
            {
                _isCompleted = isCompleted;
                statusChanged = true;
            }

            return (statusChanged);
        }
        protected virtual bool calculateCompleted()
        {
            return (true);
        }

        protected virtual void initializeStageInfo()
        {

        }

        protected virtual void dispose()
        {

        }

        protected void fireStatusChanged()
        {

            // An event with no subscribers is null, so each raise checks for that first.
            if (StatusChanged != null)
            {
                StatusChanged(this);
            }
        }

        protected void fireSendToStage(int index)
        {
            if (SendToStage != null)
            {
                SendToStage(this, index);
            }
        }

        protected void fireDataUpdated()
        {

            if (DataUpdated != null)
            {
                DataUpdated(this);
            }
        }

        protected void handleModelUpdate()
        {
            if(_enabled)
            {
                // DataUpdated goes out before completion is rechecked, so listeners react to the
                // new data before any StatusChanged.
                fireDataUpdated();
                CheckCompleted();
            }
        }

        public virtual bool IsValid(bool silent, bool fix)
        {
            return true;
        }

        public bool Prepare()
        {            
            return (prepareStage());
        }

        public void ProcessAutoStage()
        {
            // Fires at most once per value set: the index is sent and then reset to -1.
            if (_autoNextStage != -1)
            {
                fireSendToStage(_autoNextStage);
                _autoNextStage = -1;
            }
        }
    }
}
