/*
 * One entry in the sequence map: it wraps a designer button that shows the stage's short title, is
 * coloured by stage state, and raises StageClicked with itself as sender so the owner can read its
 * Index.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TelmeTro.Wizards.Stages;


namespace TelmeTro.Wizards.Navigator
{
public partial class SequenceMapStageButton : UserControl
{
  #region Constructors
  public delegate void WizardStageClicked(object sender);
  public event WizardStageClicked StageClicked;

  public SequenceMapStageButton() : base()
  {
    //This call is required by the Windows.Forms Designer.
    InitializeComponent();
  }
  /// <summary>
  /// Besides the two updates, this sets the inner button's alignment and sets Index before the
  /// updates. The SequenceMap code sets Index and calls the update methods directly instead.
  /// </summary>
  public void Initialize(BaseWizardStage.StageInfo stageInfo, int index, BaseWizardStage.StageState initialState)
  {
    initializeControls();
    mStageIndex = index;
    UpdateStageInfo(stageInfo);
    UpdateStageState(initialState);
  }
  #endregion

  #region Private Fields
  /// <summary>
  /// Stays -1 until Index or Initialize assigns it.
  /// </summary>
  int mStageIndex = -1;
  #endregion

  #region Public Properties
  public int Index
  {
    get
    {
      return mStageIndex;
    }
    set
    {
      mStageIndex = value;
    }
  }
  /// <summary>
  /// Every call makes the control visible. Unavailable greys and disables the button, Current
  /// colours it yellow and enables it, and Available enables it with the visual-style colour. Any
  /// other value changes nothing else.
  /// </summary>
  public void UpdateStageState(BaseWizardStage.StageState stageState)
  {
    this.Visible = true;
    switch (stageState)
    {
      case BaseWizardStage.StageState.Unavailable:
        button1.UseVisualStyleBackColor = false;
        this.button1.BackColor = Color.LightGray;
        button1.Enabled = false;
        return;
      case BaseWizardStage.StageState.Current:
        button1.Enabled = true;
        button1.UseVisualStyleBackColor = false;
        this.button1.BackColor = Color.LightYellow;
        return;
      case BaseWizardStage.StageState.Available:
        button1.Enabled = true;
        button1.UseVisualStyleBackColor = true;
        return;
    }
  }

  /// <summary>
  /// Only the short title appears here; the Navigator shows the long title in its own label.
  /// </summary>
  public void UpdateStageInfo(BaseWizardStage.StageInfo stageInfo)
  {
    button1.Text = stageInfo.ShortTitle;
  }
  #endregion

  #region Private Functions
  private void initializeControls()
  {
    button1.Top = 0;
    button1.Left = 0;
    button1.TextAlign = ContentAlignment.MiddleLeft;
  }
  #endregion

  #region Event Handlers
  private void TwizzardSequenceMapStage_Load(object sender, EventArgs e)
  {

  }

  private void button1_Click(object sender, EventArgs e)
  {
    fireClicked();
  }
  #endregion

  #region Fire Events
  private void fireClicked()
  {
    if (StageClicked != null)
    {
      StageClicked(this);
    }
  }
  #endregion

}
}
