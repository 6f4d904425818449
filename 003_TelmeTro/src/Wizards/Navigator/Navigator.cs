/*
 * Wizard host control: Initialize wires a stage manager's events, fills the sequence map and
 * buttons from its stages and states, then starts it at the given stage. Button clicks and map
 * selections are forwarded to the manager. The manager's state updates flow back to refresh the
 * map, the Previous/Next enabling, the long title and Finish. The manager's finished and cancelled
 * events are raised again as this control's own events, with this control as sender.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TelmeTro.Wizards.StageManagers;
using TelmeTro.Wizards.Stages;


namespace TelmeTro.Wizards.Navigator
{
public partial class Navigator : UserControl
{
  #region Events
  public event BaseStageManager.WizardFinishedEventHandler Finished;
  public event BaseStageManager.WizardCancelledEventHandler Cancelled;
  #endregion

  #region Fields
  /// <summary>
  /// Set by Initialize and used by every handler and helper, so none of them may run before
  /// Initialize.
  /// </summary>
  private BaseStageManager _wizardStageManager;
  #endregion

  #region Constructors
  public Navigator() : base()
  {
    this.InitializeComponent();

    // Runs after InitializeComponent because it overwrites the designer's placeholder button texts
    // and the divider colour.
    this.loadResources();
  }
    
  private void loadResources()
  {
    btnNext.Text = Res.Wiz_Next;
    btnPrevious.Text = Res.Wiz_Previous;
    btnFinish.Text = Res.Wiz_Finish;
    btnCancel.Text = Res.Wiz_Cancel;
    panel1.BackColor = System.Drawing.Color.FromArgb(153, 180, 209);
  }
  #endregion

  /// <summary>
  /// Returns false after reporting the exception if any step throws; the manager is stored before
  /// the try, so it stays assigned, and handlers subscribed before the failing step stay attached.
  /// </summary>
  public bool Initialize(BaseStageManager aStageManager, int startingStage)
  {
    bool rtn = true;

    _wizardStageManager = aStageManager;

    try
    {
      _wizardStageManager.UpdateStageStates += _wizardStageManager_UpdateStageStates;
      _wizardStageManager.UpdateStageDetails += _wizardStageManager_UpdateStageDetails;
      _wizardStageManager.Finished += _wizardStageManager_Finished;
      _wizardStageManager.Cancelled += _wizardStageManager_Cancelled;

      wizardSequenceMap1.StageSelected += wizardSequenceMap1_StageSelected;

      //add the stages to the host      
      _wizardStageManager.AddStageUIsToHost(pnlContents);

      // Must precede applyStageStates: map buttons are created only through UpdateStageInfo, and
      // UpdateStageState ignores indices that have no button yet.
      applyStageInfos(_wizardStageManager.Stages);
      applyStageStates(_wizardStageManager.StageStates);
      initializeButtons();
      updateFinish();

      // Start comes last, so the manager's first updates find the map and buttons already built.
      _wizardStageManager.Start(startingStage);
    }
    catch (Exception ex)
    {
      ErrorHandling.HandleException(ex, Utils.StringFormat(Res.ErrMsg_Initialization, "Wizard Navigator.", ex.Message), true);
      rtn = false;
    }

    return rtn;
  }

  #region Event Handlers -- Stage Manager Events
  /// <summary>
  /// A click on a map button goes straight to the manager; the UI changes only when the manager
  /// reports new states.
  /// </summary>
  private void wizardSequenceMap1_StageSelected(object sender, int stageIndex)
  {
    _wizardStageManager.GotoStage(stageIndex);
  }

  private void _wizardStageManager_Cancelled(object Sender)
  {
    fireCancelled();
  }

  private void _wizardStageManager_Finished(object Sender)
  {
    fireFinished();
  }

  private void _wizardStageManager_UpdateStageStates(object sender, List<BaseWizardStage.StageState> stageStates)
  {
    applyStageStates(stageStates);
    // The long title is refreshed only here, so it follows the manager's state reports.
    lblStageLongTitle.Text = getCurrentLongTitle();
    updateFinish();
  }

  private void _wizardStageManager_UpdateStageDetails(object sender, List<BaseWizardStage> stages)
  {
    applyStageInfos(stages);
  }
  #endregion

  #region Event Handlers -- Button Press Events
  /// <summary>
  /// Navigation failures are reported with an empty message and not rethrown, leaving the wizard
  /// open.
  /// </summary>
  private void btnPrevious_Click(object sender, EventArgs e)
  {
    try
    {
      _wizardStageManager.Previous();
    }
    catch (Exception ex)
    {
      ErrorHandling.HandleException(ex, "", true);
    }
  }

  private void btnNext_Click(object sender, EventArgs e)
  {
    try
    {
      _wizardStageManager.Next();
    }
    catch (Exception ex)
    {
      ErrorHandling.HandleException(ex, "", true);
    }
  }

  private void btnFinish_Click(object sender, EventArgs e)
  {
    try
    {
      _wizardStageManager.Finish();
    }
    catch (Exception ex)
    {
      ErrorHandling.HandleException(ex, "", true);
    }
  }

  private void btnCancel_Click(object sender, EventArgs e)
  {
    try
    {
      _wizardStageManager.Cancel();
    }
    catch (Exception ex)
    {
      ErrorHandling.HandleException(ex, "", true);
    }
  }
  #endregion

  #region Functions

  /// <summary>
  /// The list position is the stage index, so button i of the map always shows stages[i].
  /// </summary>
  private void applyStageInfos(List<BaseWizardStage> stages)
  {
    for (int i = 0; i < stages.Count; i++)
    {
      wizardSequenceMap1.UpdateStageInfo(i, stages[i].Info);
    }
  }

  /// <summary>
  /// Uses the manager's CurrentStageIndex at the moment of the call. For example, at index 0 the
  /// lookup of stage -1 gives Unavailable and Previous is disabled, while Next is enabled unless
  /// stage 1 is Unavailable.
  /// </summary>
  private void applyStageStates(List<BaseWizardStage.StageState> stageStates)
  {
    for (int i = 0; i < stageStates.Count; i++)
    {
      wizardSequenceMap1.UpdateStageState(i, stageStates[i]);
    }

    BaseWizardStage.StageState state;
    state = getStageState(_wizardStageManager.CurrentStageIndex - 1, stageStates);
    applyStageStateToButton(btnPrevious, state);

    state = getStageState(_wizardStageManager.CurrentStageIndex + 1, stageStates);
    applyStageStateToButton(btnNext, state);
  }

  private string getCurrentLongTitle()
  {
    if (_wizardStageManager.CurrentStage != null)
    {
      return _wizardStageManager.CurrentStage.Info.LongTitle;
    }

    return "";
  }

  /// <summary>
  /// Evaluated at Initialize and on each state update, so Finish tracks the manager's CanFinish at
  /// those points.
  /// </summary>
  private void updateFinish()
  {
    btnFinish.Enabled = _wizardStageManager.CanFinish;
  }

  /// <summary>
  /// Any state other than Unavailable, Current included, enables the button.
  /// </summary>
  private void applyStageStateToButton(System.Windows.Forms.Button aButton, BaseWizardStage.StageState state)
  {
    if (state == BaseWizardStage.StageState.Unavailable)
    {
      aButton.Enabled = false;
    }
    else
    {
      aButton.Enabled = true;
    }
  }

  /// <summary>
  /// Indices below 0 or at or above the manager's StageCount yield Unavailable. The bound comes
  /// from the manager, not from the list's own count.
  /// </summary>
  private BaseWizardStage.StageState getStageState(int stageIndex, List<BaseWizardStage.StageState> stageStates)
  {
    BaseWizardStage.StageState rtnState = BaseWizardStage.StageState.Unavailable;

    if (stageIndex >= 0 && stageIndex < _wizardStageManager.StageCount)
    {
      rtnState = stageStates[stageIndex];
    }

    return rtnState;
  }

  /// <summary>
  /// Raised only when someone is subscribed; the sender is this control, not the manager.
  /// </summary>
  private void fireFinished()
  {
    if (Finished != null)
    {
      Finished(this);
    }
  }

  private void fireCancelled()
  {
    if (Cancelled != null)
    {
      Cancelled(this);
    }
  }

  /// <summary>
  /// With exactly one stage, only Finish and Cancel remain visible; any other count, zero included,
  /// shows the navigation controls.
  /// </summary>
  private void initializeButtons()
  {
    if (_wizardStageManager.StageCount == 1)
    {
      btnNext.Visible = false;
      btnPrevious.Visible = false;
      wizardSequenceMap1.Visible = false;
    }
    else
    {
      btnNext.Visible = true;
      btnPrevious.Visible = true;
      wizardSequenceMap1.Visible = true;
    }

  }
  #endregion

  private void panel2_Paint(object sender, PaintEventArgs e)
  {

  }
}
}
