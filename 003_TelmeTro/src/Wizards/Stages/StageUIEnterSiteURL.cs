/*
 * Stage UI that binds one text box to the model's SiteURL. modelToUI fills the box, uiToModel
 * copies its text back without any check and returns true, and each edit calls handleDataEntry.
 */
using System;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Stage that asks for a site address.
    /// </summary>
    public partial class StageUIEnterSiteURL : BaseWizardStageUI
    {
        private StageEnterSiteURL _model;

        public StageUIEnterSiteURL(StageEnterSiteURL stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            _model = stageModel;
            lblPrompt.Text = Res.Wiz_EnterSiteUrl;
        }

        /// <summary>
        /// Gives the base class the typed model that was stored in the constructor.
        /// </summary>
        protected override BaseWizardStage getStageModel()
        {
            return _model;
        }

        protected override void modelToUI()
        {
            txtName.Text = _model.SiteURL;
        }

        protected override bool uiToModel()
        {
            _model.SiteURL = txtName.Text;
            return true;
        }

        private void txtName_TextChanged(object sender, EventArgs e)
        {
            handleDataEntry();
        }
    }
}
