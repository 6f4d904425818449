/*
 * Stage UI that binds one text box to the model's DisplayName. modelToUI fills the box, uiToModel
 * copies its text back and always returns true, and each edit calls handleDataEntry.
 */
using System;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Stage that asks for a display name.
    /// </summary>
    public partial class StageUIEnterName : BaseSyncDefStageUI
    {
        private StageEnterName _model;

        public StageUIEnterName(StageEnterName stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            _model = stageModel;
            lblPrompt.Text = Res.Wiz_EnterName_LongTitle;
        }

        protected override void modelToUI()
        {
            txtName.Text = _model.DisplayName;
        }

        protected override bool uiToModel()
        {
            _model.DisplayName = txtName.Text;
            // No check is made here, so an empty name is still accepted.
            return true;
        }

        private void txtName_TextChanged(object sender, EventArgs e)
        {
            handleDataEntry();
        }
    }
}
