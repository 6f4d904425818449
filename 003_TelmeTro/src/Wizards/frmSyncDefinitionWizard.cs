/*
 * A dialog form that hosts the sync definition wizard control and reports how it ended. Initialize
 * subscribes to the wizard's Finished and Cancelled events before starting it at the given stage.
 * It reports any exception and returns false. Finishing or cancelling sets DialogResult and hides
 * the form, and closing the form disposes the wizard. The caption shows the app name, or a format
 * built from the definition's type once that type is set.
 */
namespace TelmeTro.Wizards
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using DraraVan;
	using DraraVan.Connectors;
	using TelmeTro.Data;
	using TelmeTro.Properties;
	using TelmeTro.Wizards.StageManagers;
	using TelmeTro.Wizards.Stages;
	
	using Extensibility;

	public partial class frmSyncDefinitionWizard : System.Windows.Forms.Form
	{
		#region Fields (1) 

		/// <summary>
		/// Reported to callers through FormResult; it starts as OK and is set to Cancel
		/// when the wizard is cancelled.
		/// </summary>
		System.Windows.Forms.DialogResult _formResult = System.Windows.Forms.DialogResult.OK;
		#endregion Fields 

		#region Constructors (1) 

		public frmSyncDefinitionWizard()
		{
			InitializeComponent();
			Utils.SetSPAIFormIcon(this, true);
		}
		#endregion Constructors 

		#region Properties (3) 

		public DialogResult FormResult
		{
			get
			{ 
				return _formResult;
			}
		}
		public SyncDefinition SyncDef
		{
			get
			{ 
				// The null guards let these properties answer before InitializeComponent has
				// created the wizard; the getter then returns null.
				if (syncDefWizard == null)
				{
					return null; 
				}
				return syncDefWizard.MapPartDefinition; 
			}
			set
			{
				if (syncDefWizard == null) 
				{
					return; 
				}
				syncDefWizard.MapPartDefinition = value;
				// The caption follows the assigned definition right away rather than waiting for
				// Initialize.
				updateCaption();
			}
		}
		public SyncDefinitionType SyncDefType
		{
			get
			{ 
				if (syncDefWizard == null)
				{
					return SyncDefinitionType.None; 
				}
				return syncDefWizard.SyncDefType; 
			}
			set
			{
				if (syncDefWizard == null) 
				{
					return; 
				}
				syncDefWizard.SyncDefType = value;
			}
		}
		#endregion Properties 

		#region Methods (5) 

		// Public Methods (1) 
		public bool Initialize(SyncDefinitionType syncDefType, SyncDefinition syncDef, int startingStage)
		{
			bool rc = true;
			try
			{
				// Handlers are attached before the wizard starts, and each call to Initialize
				// attaches them again.
				syncDefWizard.Finished += new BaseStageManager.WizardFinishedEventHandler(syncDefWizard_Finished);
				syncDefWizard.Cancelled += new BaseStageManager.WizardCancelledEventHandler(syncDefWizard_Cancelled);
				
				syncDefWizard.Initialize(syncDefType, syncDef, startingStage);
				updateCaption();
			}
			catch (Exception ex)
			{
				rc = false;
				// The error is reported here and not rethrown, so callers must check the returned
				// flag.
				ErrorHandling.HandleException(ex, Utils.StringFormat(Res.ErrMsg_Initialization, "SharePoint Map Part", ex.Message), true);
			}
			return rc;
		}
		
		// Private Methods (4) 

		private void frmSyncDefWizard_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			try
			{
				// Disposal errors are only logged, so closing the form always goes ahead.
				syncDefWizard.Dispose();
			}
			catch (Exception ex)
			{
				Logging.LogException(ex, "Error closing sync pack wizard.");
			}
		}
		private void syncDefWizard_Cancelled(object Sender)
		{
			_formResult = DialogResult.Cancel;
			DialogResult = DialogResult.Cancel;
			this.Hide();
		}

		private void syncDefWizard_Finished(object Sender)
		{
			// _formResult is not touched here, so it stays OK unless a cancel happened earlier.
			DialogResult = DialogResult.OK;
			this.Hide();
		}
		private void updateCaption()
		{
			string text = Utils.GetAppName();
			string syncDefName = "";
			// Without a definition, or with type None, the caption is just the app name.
			if (syncDefWizard.MapPartDefinition != null && 
				syncDefWizard.MapPartDefinition.SyncDefType != SyncDefinitionType.None)
			{
				switch (syncDefWizard.MapPartDefinition.SyncDefType)
				{
					case SyncDefinitionType.MyCalendar: syncDefName = Res.MapPartName_Calendar; break;
					case SyncDefinitionType.MyTasks: syncDefName = Res.MapPartName_Tasks; break;
					case SyncDefinitionType.Issues: syncDefName = Res.MapPartName_Issues; break;
					case SyncDefinitionType.SharePointDocuments: syncDefName = Res.MapPartName_SPDocuments; break;
					case SyncDefinitionType.SharePointList: syncDefName = Res.MapPartName_SPList; break;
                    case SyncDefinitionType.SharePointCustomList: syncDefName = Res.MapPartName_SPCustomList; break;
					case SyncDefinitionType.SharePointSearch: syncDefName = Res.MapPartName_SPSearch; break;
					case SyncDefinitionType.SiteExplorer: syncDefName = Res.MapPartName_SiteExplorer; break;
					case SyncDefinitionType.Images: syncDefName = Res.MapPartName_Images; break;
					case SyncDefinitionType.ImportResources: syncDefName = Res.MapPartName_ImportResources; break;
					// A type not listed leaves syncDefName empty, so the caption format gets an
					// empty name.
					case SyncDefinitionType.ImportCategories: syncDefName = Res.MapPartName_ImportCategories; break;
				}
				text = Utils.StringFormat(Res.Wiz_CaptionFormat, syncDefName);
			}
			this.Text = text;
		}
		#endregion Methods 
	}
}
