using System.Text.RegularExpressions;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// Review stage: shows the summary the stage manager builds from all stages.
    /// </summary>
    public partial class StageUIReviewAll : BaseSyncDefStageUI
    {
        public StageUIReviewAll(StageReviewAll stageModel)
            : base(stageModel)
        {
            InitializeComponent();
            lblTitle.Text = Res.Wiz_ReviewAll_LongTitle;
        }

        /// <summary>
        /// The summary is a run of HTML definition terms and details; a term starts a line and a
        /// detail an indented one.
        /// </summary>
        protected override void modelToUI()
        {
            string text = _stageModel.SummaryText ?? "";
            text = text.Replace("<dt>", "\r\n").Replace("<dd>", "\r\n    ").Replace("</dd>", "");
            text = Regex.Replace(text, "<[^>]*>", "");
            txtSummary.Text = System.Net.WebUtility.HtmlDecode(text).Trim();
        }
    }
}
