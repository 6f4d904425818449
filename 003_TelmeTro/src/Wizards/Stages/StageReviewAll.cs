/*
 * A final wizard stage that only shows review text. It is left out of the summary, counts as
 * complete at all times, and raises a model update whenever its summary text is assigned.
 */
namespace TelmeTro.Wizards.Stages
{
	using DraraVan;
	using TelmeTro.Data;
	using TelmeTro.Properties;
	using TelmeTro.Wizards.StageManagers;

	public class StageReviewAll : BaseSyncDefStage
	{
		#region Fields (1) 

		private const string StageKey = "ReviewAll";
		#endregion Fields 

		#region Constructors (1) 

		public StageReviewAll()
		{
			_includeInSummary = false;
		}
		#endregion Constructors 

		#region Properties (1) 

		/// <summary>
		/// Get or set summary text for this stage.
		/// </summary>
		public override string SummaryText
		{
			get { return _summaryText; }
			set 
			{ 
				_summaryText = value; 
				// Assigning the text notifies listeners, so a shown review page can refresh.
				handleModelUpdate(); 
			}
		}
		#endregion Properties 

		#region Methods (2) 

		// Protected Methods (2) 

		protected override bool calculateCompleted()
		{
			return true;
		}
		protected override void initializeStageInfo()
		{
			_stageInfo = new BaseWizardStage.StageInfo(
				Res.Wiz_ReviewAll_ShortTitle, 
				Res.Wiz_ReviewAll_LongTitle, 
				"", StageKey);
		}
		#endregion Methods 
	}
}
