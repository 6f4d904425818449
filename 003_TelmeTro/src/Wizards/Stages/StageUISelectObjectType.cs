/*
 * A wizard page that lets the user pick one list type by radio button and copies that choice to
 * and from the stage model. modelToUI checks the button for the definition's first object type,
 * and uiToModel maps the checked button back to a List.ListTypes value. Each button's
 * CheckedChanged handler forwards to handleDataEntry. When a button is picked, WinForms raises
 * CheckedChanged on both the button being cleared and the one being checked.
 */
namespace TelmeTro.Wizards.Stages
{
	using System;
	using System.Collections.Generic;
	using System.Windows.Forms;
	using DraraVan.Connectors;
	using TelmeTro.Properties;
	
	
	public partial class StageUISelectObjectType : BaseSyncDefStageUI
	{
		public StageUISelectObjectType(BaseSyncDefStage stageModel)
			: base (stageModel)
		{
			InitializeComponent();
			loadResources();
		}

		private void loadResources()
		{
			rbtnDocuments.Text = Res.Wiz_SelectListType_Docs;
			rbtTasks.Text = Res.Wiz_SelectListType_Tasks;
			rbtnCalendar.Text = Res.Wiz_SelectListType_Calendar;
			rbtnIssues.Text = Res.Wiz_SelectListType_Issues;
			rbntAnnouncements.Text = Res.Wiz_SelectListType_Announcements;
			rbtnLinks.Text = Res.Wiz_SelectListType_Links;
			// Labels set here replace the placeholder texts from InitializeComponent, so this must
			// run after it.
			rbtnImages.Text = Res.Wiz_SelectListType_Images; 
			// The other labels come from resources; this one is set in code. The button is hidden
			// in the designer but still maps to ListTypes.Unknown.
			rbtnOther.Text = "Custom[]";
		}

		private void rbtTasks_CheckedChanged(object sender, EventArgs e)
		{
			handleDataEntry();
		}
	
		private void rbtnCalendar_CheckedChanged(object sender, EventArgs e)
		{
			handleDataEntry();
		}
	
		private void rbtnIssues_CheckedChanged(object sender, EventArgs e)
		{
			handleDataEntry();
		}
	
		private void rbntAnnouncements_CheckedChanged(object sender, EventArgs e)
		{
			handleDataEntry();
		}
	
		private void rbtnLinks_CheckedChanged(object sender, EventArgs e)
		{
			handleDataEntry();
		}
	
		private void rbtnDocuments_CheckedChanged(object sender, EventArgs e)
		{
			handleDataEntry();
		}
		
		private void rbtnImages_CheckedChanged(object sender, EventArgs e)
		{
			handleDataEntry();
		}
		
		private void rbtnOther_CheckedChanged(object sender, EventArgs e)
		{
			handleDataEntry();
		}
	
		protected override void modelToUI()
		{
			StageSelectObjectTypes model = _stageModel as StageSelectObjectTypes;
			List.ListTypes tType = List.ListTypes.Unknown;
			// With no object types in the definition, no button is checked and the current
			// selection stays as it is.
			if (model.SyncDefinition.ObjectTypes.Count > 0)
			{
				tType = model.SyncDefinition.ObjectTypes[0];
				selectType(tType);
			}
		}

		private void selectType(List.ListTypes type)
		{
			switch (type)
			{
				case List.ListTypes.Announcements: rbntAnnouncements.Checked = true; break;
				case List.ListTypes.Calendar: rbtnCalendar.Checked = true; break;
				case List.ListTypes.Documents: rbtnDocuments.Checked = true; break;
				case List.ListTypes.Hyperlinks: rbtnLinks.Checked = true; break;
				case List.ListTypes.Issues: rbtnIssues.Checked = true; break;
				case List.ListTypes.Tasks: rbtTasks.Checked = true; break;
				case List.ListTypes.Images: rbtnImages.Checked = true; break;
				// Unknown checks the hidden button, so the page can show no visible selection
				// while a button is still checked.
				case List.ListTypes.Unknown: rbtnOther.Checked = true; break;
				// Types without a button leave the current check untouched.
				default: break;
			}
		}
		protected override bool uiToModel()
		{
			List.ListTypes type = List.ListTypes.Unknown;
			StageSelectObjectTypes model = _stageModel as StageSelectObjectTypes;
			// Buttons are tested in this fixed order, and the first checked one wins; if none is
			// checked, the type falls through to Unknown.
			if (rbntAnnouncements.Checked)
			{
				type = List.ListTypes.Announcements;
			}
			else if (rbtnCalendar.Checked)
			{
				type = List.ListTypes.Calendar;
			}
			else if (rbtnIssues.Checked)
			{
				type = List.ListTypes.Issues;
			}
			else if (rbtnLinks.Checked)
			{
				type = List.ListTypes.Hyperlinks;
			}
			else if (rbtTasks.Checked)
			{
				type = List.ListTypes.Tasks;
			}
			else if (rbtnDocuments.Checked)
			{
				type = List.ListTypes.Documents;
			}
			else if (rbtnImages.Checked)
			{
				type = List.ListTypes.Images;
			}
			else
			{
				type = List.ListTypes.Unknown;
			}
			// The definition's types are replaced only when the chosen type is not already
			// selected. Picking Tasks when Tasks is already there leaves the list as it is, and
			// picking Calendar clears it and adds Calendar alone.
			if (!model.IsObjectTypeSelected(type))
			{
				model.ClearObjectTypes();
				model.AddObjectType(type);
			}
			// This page never blocks moving on; it reports success for every selection.
			return true;
		}

		private void StageUISelectObjectType_Load(object sender, EventArgs e)
		{

		}
	}
}
