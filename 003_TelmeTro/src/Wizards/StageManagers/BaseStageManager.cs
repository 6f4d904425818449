/*
 * Keeps a wizard's parallel lists of stage models, stage UIs and per-stage states, and drives
 * navigation between them. Subclasses register stages through addStage inside initializeStages.
 * Initialize then loads data, records each stage's completion as a bit in _completedStages and
 * builds _canFinishMask from the stage count. GotoStage validates the stage being left, prepares
 * the target, swaps the visible UIs and raises UpdateStageStates. A stage is enabled when every
 * bit in its enabled mask is completed, and Finish and Cancel end in the Finished and Cancelled
 * events.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TelmeTro.Data;
using TelmeTro.Wizards.Stages;
namespace TelmeTro.Wizards.StageManagers
{
	public class BaseStageManager : IDisposable
	{
		public delegate void UpdateStageDetailsEventHandler(object Sender, List<BaseWizardStage> stages);
		public delegate void UpdateStageStatesEventHandler(object Sender, List<BaseWizardStage.StageState> stageStates);
		public delegate void WizardFinishedEventHandler(object Sender);
		public delegate void WizardCancelledEventHandler(object Sender);
		public event UpdateStageDetailsEventHandler UpdateStageDetails;
		public event UpdateStageStatesEventHandler UpdateStageStates;
		public event WizardFinishedEventHandler Finished;
		public event WizardCancelledEventHandler Cancelled;
		protected List<BaseWizardStage.StageState> _stageStates;
		protected List<BaseWizardStage> _wizardStageModels;
		protected List<BaseWizardStageUI> _wizardStageUIs;
		/// <summary>
		/// Holds one flag per stage position ("Stage" plus the index), set while that stage reports
		/// itself completed.
		/// </summary>
		protected BaseWizardStage.StageFlags _completedStages;
		/// <summary>
		/// Covers one flag per stage; CanFinish needs all of them in _completedStages.
		/// </summary>
		protected BaseWizardStage.StageFlags _canFinishMask;
		public List<BaseWizardStage> Stages
		{
			get
			{
				return _wizardStageModels;
			}
		}
        public List<BaseWizardStage.StageState> StageStates
		{
			get
			{
				return _stageStates;
			}
		}
		public int StageCount
		{
			get
			{
				return _wizardStageModels.Count;
			}
		}
        /// <summary>
        /// A value of -1 means no stage has been shown yet, and leaveStage then skips validation.
        /// </summary>
        protected int _currentStageIndex = -1;
		public int CurrentStageIndex
		{
			get
			{
				return _currentStageIndex;
			}
		}
		public BaseWizardStage CurrentStage
		{
			get
			{
				// Before the first successful GotoStage the index is -1, so this indexer throws.
				return _wizardStageModels[_currentStageIndex];
			}
		}
		public bool CanFinish
		{
			get
			{
				// With a two-stage mask and only one stage completed, the AND leaves a single bit,
				// which differs from the mask, so the result is false.
				return (_canFinishMask & _completedStages) == _canFinishMask;
			}
		}
		public BaseStageManager()
		{
			_wizardStageModels = new List<BaseWizardStage>();
			_wizardStageUIs = new List<BaseWizardStageUI>();
			_stageStates = new List<BaseWizardStage.StageState>();
			_completedStages = BaseWizardStage.StageFlags.None;
        }
        /// <summary>
        /// Stages must already be in the list when completion is stored, because
        /// storeCompletionState locates them by IndexOf. Each call appends one state per stage, so
        /// _stageStates lines up with the stages only if this runs once.
        /// </summary>
        public void Initialize()
        {
            initializeStages();
            initializeData();
            loadData();
            foreach (BaseWizardStage stage in _wizardStageModels)
            {
                stage.UpdateCompleted();
                storeCompletionState(stage);
                // Every stage starts Unavailable, and the real states are worked out on the first
                // successful GotoStage.
                _stageStates.Add(BaseWizardStage.StageState.Unavailable);
                stage.StatusChanged += new BaseWizardStage.StatusChangedEventHandler(stage_StatusChanged);
                stage.SendToStage += new BaseWizardStage.NavigateToStageEventHandler(stage_SendToStage);
            }
            _canFinishMask = createCanFinishMask(StageCount);
		}
		/// <summary>
		/// Hides every UI before showing one. A start of -1 means the last stage, so with two
		/// stages it becomes 1.
		/// </summary>
		public bool Start(int startingStage)
		{
			hideAllStages();
			if (startingStage == -1)
				startingStage = _wizardStageModels.Count - 1;
			return GotoStage(startingStage);
		}
		/// <summary>
		/// A target past the last stage is only logged by GotoStage and returns false.
		/// </summary>
		public bool Next()
		{
		    return GotoStage(_currentStageIndex + 1);
		}
		public bool Previous()
		{
		    return GotoStage(_currentStageIndex - 1);
		}
		public void Finish()
		{
			finishWizard();
		}
		public void Cancel()
		{
			fireCancelled();
		}
		/// <summary>
		/// Returns true when no stage is current yet; otherwise the current stage's data must pass
		/// validation.
		/// </summary>
		protected virtual bool leaveStage(int stageIndex)
		{
			bool validStage = true;
			if (isValidStageIndex(_currentStageIndex))
				validStage = isStageDataValid(_currentStageIndex, stageIndex);
			return validStage;
		}
		/// <summary>
		/// An invalid target is logged and returns false. If the current stage fails validation,
		/// nothing changes. Preparation and the completion recheck run even when prepareStage
		/// refuses.
		/// </summary>
		public bool GotoStage(int stageIndex)
		{
			bool isStageChanged = false;
			if (!isValidStageIndex(stageIndex))
				Logging.Log(stageIndex.ToString() + " is not a valid stage index for stage manager '" + GetType().ToString() + "'.");
			else if (leaveStage(_currentStageIndex))
			{
				bool isStagePrepared = prepareStage(stageIndex);
				// update the conpleted state of the stage
				_wizardStageModels[stageIndex].CheckCompleted();
				if (isStagePrepared)
				{
					// On success the old UI is hidden before the index moves, so the recalculation
					// below marks the new stage Current.
					if (isValidStageIndex(_currentStageIndex))
						hideStage(_currentStageIndex);
					_currentStageIndex = stageIndex;
					showStage(_currentStageIndex);
					fireUpdateStageStates(true);
					isStageChanged = true;
				}
				else
				{
					// prepareStage made the target UI visible, so a refused stage is hidden again.
					hideStage(stageIndex);
				}
			}
			return isStageChanged;
		}
		/// <summary>
		/// Each UI is added visible and filling the host; Start later hides them all before showing
		/// one.
		/// </summary>
		public void AddStageUIsToHost(Panel host)
		{
			foreach (BaseWizardStageUI stageUI in _wizardStageUIs)
				addStageUIToHost(stageUI, host);
		}
		/// <summary>
		/// A stage whose mask is Stage0 is enabled only while stage 0 is completed. A mask of None
		/// always compares equal, so that stage is always enabled.
		/// </summary>
		public bool IsStageEnabled(int stageIndex)
		{
			BaseWizardStage.StageFlags stageMask = _wizardStageModels[stageIndex].StageEnabledMask;
			return (stageMask & _completedStages) == stageMask;
		}
		/// <summary>
		/// Errors during disposal are logged rather than rethrown.
		/// </summary>
		public void Dispose()
		{
			try
			{
				dispose();
			}
			catch (Exception ex)
			{
				Logging.LogException(ex, "Error disposing of stage manager");
			}
		}
		/// <summary>
		/// Lets a stage ask for navigation; the request goes through the same validation as Next
		/// and Previous.
		/// </summary>
		void stage_SendToStage(object Sender, int stageIndex)
		{
			GotoStage(stageIndex);
		}
		void stage_StatusChanged(object Sender)
		{
			storeCompletionState(Sender as BaseWizardStage);
			// we need to update the stage states in case this stage completing allowed us to navigate
			fireUpdateStageStates(true);
		}
		private void hideAllStages()
		{
			for (int index = 0; index < _wizardStageUIs.Count; index++)
				hideStage(index);
		}
		private bool isValidStageIndex(int index)
		{
			return (index >= 0 && index < StageCount);
		}
		/// <summary>
		/// Maps list position to a flag name, so the third stage becomes "Stage2". That bit is set
		/// or cleared to match IsCompleted.
		/// </summary>
		private void storeCompletionState(BaseWizardStage wizardStage)
		{
			int index = _wizardStageModels.IndexOf(wizardStage);
			string name = "Stage" + index.ToString();
			BaseWizardStage.StageFlags flag = WizardUtilities.GetStageFromString(name);
			if (wizardStage.IsCompleted)
				_completedStages |= flag;
			else
				_completedStages = _completedStages & ~flag;
		}
        /// <summary>
        /// Tells the UI set to update to reflect the current completion of stages.
        /// If recalculateStates is true, the stagemanager calculates the new completion state
        /// and fires the state update to the UI, else just fires the update to the UI.
        /// </summary>
        /// <param name="recalculateStates"></param>
		private void fireUpdateStageStates(bool recalculateStates)
		{
            if (recalculateStates)
                recalculateStageStates();
			if (UpdateStageStates != null)
				UpdateStageStates(this, _stageStates);
		}
		private void fireUpdateStageDetails()
		{
			if (UpdateStageDetails != null)
				UpdateStageDetails(this, _wizardStageModels);
		}
		/// <summary>
		/// A stage whose prerequisites are incomplete is Unavailable even if it is the current one;
		/// enabled stages are Current or Available.
		/// </summary>
		private void recalculateStageStates()
		{
			for (int index = 0; index < _wizardStageModels.Count; index++)
			{
				if (!IsStageEnabled(index))
					_stageStates[index] = BaseWizardStage.StageState.Unavailable;
				else
				{
					if (_currentStageIndex == index)
						_stageStates[index] = BaseWizardStage.StageState.Current;
					else
						_stageStates[index] = BaseWizardStage.StageState.Available;
				}
			}
		}
		private void loadData()
		{
			// set all the stage uicontrols to not load templates as we will be setting 
			// them at once, which will be much quicker
			setStagesEnabledState(false);
			loadStageData();
			setStagesEnabledState(true);
		}
		private bool isSummaryStage(int stageIndex)
		{
			return isSummaryStage(_wizardStageModels[stageIndex]);
		}
		private bool isSummaryStage(BaseWizardStage stageModel)
		{
			return (stageModel as StageReviewAll) != null;
		}
		private bool isFilterStage(int stageIndex)
		{
			return isFilterStage(_wizardStageModels[stageIndex]);
		}
		private bool isFilterStage(BaseWizardStage stageModel)
		{
			return (stageModel as StageDefineFilter) != null;
		}
		/// <summary>
		/// Enum.GetValues returns values in ascending order. Position 0 is skipped and the next
		/// stageCount values are ORed, so two stages combine the values at positions 1 and 2. A
		/// count larger than the values after position 0 makes GetValue throw.
		/// </summary>
		private BaseWizardStage.StageFlags createCanFinishMask(int stageCount)
		{
			BaseWizardStage.StageFlags mask = BaseWizardStage.StageFlags.None;
			Array flagValues = Enum.GetValues(typeof(BaseWizardStage.StageFlags));
			for (int index = 1; index <= stageCount; index++)
			{
				BaseWizardStage.StageFlags flag = (BaseWizardStage.StageFlags)flagValues.GetValue(index);
				mask |= flag;
			}
			return mask;
		}
		protected virtual void dispose()
		{
			foreach (BaseWizardStage stage in _wizardStageModels)
				stage.Dispose();
			foreach (BaseWizardStageUI stageUI in _wizardStageUIs)
				stageUI.Dispose();
		}
		protected void fireFinished()
		{
			if (Finished != null)
				Finished(this);
		}
		protected void fireCancelled()
		{
			if (Cancelled != null)
				Cancelled(this);
		}
		/// <summary>
		/// The new stage's StageIndex is its list position, which keeps the model and UI lists
		/// parallel.
		/// </summary>
		protected void addStage(BaseWizardStage stage, BaseWizardStageUI stageUI, BaseWizardStage.StageFlags stageEnabledMask)
		{
			int index = _wizardStageModels.Count;
			stage.StageIndex = index;
			stage.StageEnabledMask = stageEnabledMask;
			_wizardStageModels.Add(stage);
			_wizardStageUIs.Add(stageUI);
		}
		protected void addStageUIToHost(ContainerControl ctrl, Panel host)
		{
			host.Controls.Add(ctrl);
			ctrl.Left = 0;
			ctrl.Top = 0;
			ctrl.Width = host.Width;
			ctrl.Height = host.Height;
			ctrl.Dock = DockStyle.Fill;
			ctrl.Visible = true;
		}
        protected virtual void initializeStages()
        {}
        protected virtual void initializeData()
        {}
		protected virtual void hideStage(int index)
		{
			_wizardStageUIs[index].Hide();
		}
		protected virtual void showStage(int index)
		{
			_wizardStageUIs[index].Show();
			_wizardStageUIs[index].BringToFront();
		}
		/// <summary>
		/// Checks if the data is valid before we were to leave the stage passed in
		/// </summary>
		/// <param name="stageIndex">The stage that we would wish to leave</param>
		/// <returns>True if data is valid in the stage we would wish to leave, else false</returns>
		protected virtual bool isStageDataValid(int stageIndex, int nexStageIndex)
		{
			bool dataOK = _wizardStageUIs[stageIndex].UIToModel();
			if (dataOK)
				dataOK = _wizardStageModels[stageIndex].IsValid(false, true);
			return dataOK;
		}
        /// <summary>
        /// A summary stage gets text built from every stage instead of a UI Prepare call. The base
        /// version always agrees to show the stage.
        /// </summary>
        protected virtual bool prepareStage(int stageIndex)
        {
            _wizardStageUIs[stageIndex].Visible = true;
            _wizardStageModels[stageIndex].Prepare();
            if (isSummaryStage(stageIndex))
            {
                (_wizardStageModels[stageIndex] as StageReviewAll).SummaryText = getWizardSummary();
            }
            else
                _wizardStageUIs[stageIndex].Prepare();
            return true;
        }
		protected virtual void loadStageData()
		{ }
		/// <summary>
		/// Finishing happens only if the current stage validates, yet true is returned either way.
		/// </summary>
		protected virtual bool finishWizard()
		{
			if (leaveStage(_currentStageIndex))
			{
				finishStages();
				fireFinished();
			}
			return true;
		}
		protected virtual void finishStages()
		{ }
		protected void setStagesEnabledState(bool state)
		{
			foreach (BaseWizardStage stage in _wizardStageModels)
				stage.Enabled = state;
		}
        /// <summary>
        /// Only stages with IncludeInSummary contribute, each as one line in the builder, whose
        /// text is returned.
        /// </summary>
        protected string getWizardSummary()
        {
            string summaryText = "";
            SummaryTextBuilder summarySB = new SummaryTextBuilder();
            foreach (BaseWizardStage stage in _wizardStageModels)
            {
                if (stage.IncludeInSummary)
                {
                    summaryText += stage.SummaryText;
                    summarySB.addTextLine(stage.SummaryText, 1, 0);
                }
            }
            return summarySB.ToString();
        }

    }
}
