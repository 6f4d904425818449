/*
 * Column of stage buttons on the wizard's left. A button is created when UpdateStageInfo meets an
 * index that has none, and each new button is stacked below the last at fixed margins and spacing.
 * Later lookups match on a button's Index, not its position. A click on a button is raised again
 * as StageSelected with that button's index.
 */
using System;
using System.Windows.Forms;
using TelmeTro.Wizards.Stages;


namespace TelmeTro.Wizards.Navigator
{
public partial class SequenceMap : UserControl
{
  #region Delegates and Events
  public delegate void StageSelectedHandler(object sender, int stageIndex);
  public event StageSelectedHandler StageSelected;
  #endregion

  /// <summary>
  /// Joined to the images directory by plain concatenation, so that directory string must end with
  /// a path separator.
  /// </summary>
  private readonly string _backGroundImageFileName = "ProductSPWizardBackground.png";

  private readonly int _stagesLeftMargin = 14;
  private readonly int _stagesRightMargin = 14;
  /// <summary>
  /// Pixel layout: the first button's top is 43, and each later one sits 13 below the previous
  /// bottom; with 30-pixel buttons the tops are 43, 86 and 129.
  /// </summary>
  private readonly int _firstStageTop = 43;
  private readonly int _interStageSpacing = 13;

  public SequenceMap()
  {
    //This call is required by the Windows.Forms Designer.
    InitializeComponent();

    loadResources();
  }

  #region Public Functions
  /// <summary>
  /// New buttons start Unavailable, and the caller's index is stored as given.
  /// </summary>
  public void AddStageButton(BaseWizardStage.StageInfo stageInfo, int stageIndex)
  {
    int btnCount = getButtonCount();

    SequenceMapStageButton mapStage = new SequenceMapStageButton();
    mapStage.UpdateStageInfo(stageInfo);
    mapStage.UpdateStageState(BaseWizardStage.StageState.Unavailable);
    mapStage.Index = stageIndex;

    mapStage.Left = _stagesLeftMargin;

    if (btnCount == 0)
    {      
      mapStage.Top = _firstStageTop;
    }
    else
    {
      // The previous call's BringToFront moved the newest button to index 0 of Controls, so
      // Controls[0] is the last one added. With no buttons, index 0 holds the background picture,
      // which is why that case takes the other branch.
      SequenceMapStageButton lastBtn = pnlControlBackground.Controls[0] as SequenceMapStageButton;
      mapStage.Top = lastBtn.Top + lastBtn.Height + _interStageSpacing;
    }


    // At the designer width of 177, this gives 177 - 14 - 14 = 149.
    mapStage.Width = pnlControlBackground.Width - _stagesLeftMargin - _stagesRightMargin;

    mapStage.StageClicked += mapStage_StageClicked;

    pnlControlBackground.Controls.Add(mapStage);
    // Places the button above the background picture, and at Controls index 0 for the next
    // AddStageButton.
    mapStage.BringToFront();

  }

  public void UpdateStageInfo(int stageIndex, BaseWizardStage.StageInfo stageInfo)
  {
    SequenceMapStageButton mapStage = getStageButton(stageIndex);

    if (mapStage == null)
    {
      AddStageButton(stageInfo, stageIndex);
    }
    else
    {
      mapStage.UpdateStageInfo(stageInfo);
    }
  }

  /// <summary>
  /// States for indices without a button are dropped silently.
  /// </summary>
  public void UpdateStageState(int stageIndex, BaseWizardStage.StageState state)
  {
    SequenceMapStageButton mapStage = getStageButton(stageIndex);

    if (mapStage != null)
    {
      mapStage.UpdateStageState(state);
    }
  }
  #endregion

  #region Private Functions
  private void loadResources()
  {
    pictSequenceMapBackground.ImageLocation = MMUtils.GetImagesDirectory() + _backGroundImageFileName;
  }

  /// <summary>
  /// Linear search that returns the first button whose Index matches, or null.
  /// </summary>
  private SequenceMapStageButton getStageButton(int stageIndex)
  {
    SequenceMapStageButton foundButton = null;

    foreach (Control ctrl in pnlControlBackground.Controls)
    {
      if (ctrl is SequenceMapStageButton)
      {
        SequenceMapStageButton mapStage = ctrl as SequenceMapStageButton;

        if (mapStage.Index.Equals(stageIndex))
        {
          foundButton = mapStage;
          break;
        }
      }
    }

    return foundButton;
  }

  /// <summary>
  /// Counts only stage buttons, leaving out the background picture.
  /// </summary>
  private int getButtonCount()
  {
    int cnt = 0;
    foreach (Control ctrl in pnlControlBackground.Controls)
    {
      if (ctrl is SequenceMapStageButton)
      {
        cnt++;
      }
    }

    return cnt; 
  }

  #endregion

  #region Event Handlers
  /// <summary>
  /// Ignores senders that are not stage buttons.
  /// </summary>
  private void mapStage_StageClicked(object sender)
  {
    if (sender is SequenceMapStageButton)
    {
      SequenceMapStageButton button = sender as SequenceMapStageButton;
      fireStageSelected(button.Index);
    }
  }
  #endregion
  #region Fire Events
  private void fireStageSelected(int stageIndex)
  {
    if (StageSelected != null)
    {
      StageSelected(this, stageIndex);
    }
  }
  #endregion
}
}
