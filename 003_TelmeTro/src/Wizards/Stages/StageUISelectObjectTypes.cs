/*
 * Keeps seven checkboxes, one per list type, in step with the stage model's list of object types.
 * modelToUI clears every box and then checks the box for each type in the sync definition.
 * uiToModel walks the boxes and adds each checked type to the model and removes each unchecked
 * one; the model adds only types it lacks and removes only types it holds. Every checkbox change
 * is reported through handleDataEntry.
 */
using System;
using System.Windows.Forms;

namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// The UI for selecting the list types to synchronize
    /// </summary>
    public partial class StageUISelectObjectTypes : BaseSyncDefStageUI
    {
        public StageUISelectObjectTypes(BaseSyncDefStage stageModel )
			:
			base( stageModel )
        {
			InitializeComponent();
			// InitializeComponent must run first because it creates the checkboxes; this call then
			// replaces the designer's bracketed placeholder labels with resource text.
			loadResources();
        }

		private void loadResources()
		{
			this.chkCalendarItems.Text = Res.Wiz_SelectListType_Calendar;
			this.chkIssues.Text = Res.Wiz_SelectListType_Issues;
			this.chkAnnouncements.Text = Res.Wiz_SelectListType_Announcements;
			this.chkLinks.Text = Res.Wiz_SelectListType_Links;
			this.chkDocuments.Text = Res.Wiz_SelectListType_Docs;
			this.chkTasks.Text = Res.Wiz_SelectListType_Tasks;
			this.chkImages.Text = Res.Wiz_SelectListType_Images;
		}

        /// <summary>
        /// Interprets and stores the data in the UI controls back to the model
        /// </summary>
        protected override bool uiToModel()
        {
            StageSelectObjectTypes ourModel = this._stageModel as StageSelectObjectTypes;

            // Each box is stored on its own, so the model ends up holding exactly the checked
            // types among these seven. Types without a box are left as they are. For example, if
            // Tasks is checked and already present, AddObjectType finds it and does not call
            // handleModelUpdate again.
            storeObjTypeSelection(DraraVan.Connectors.List.ListTypes.Announcements, chkAnnouncements.Checked);
            storeObjTypeSelection(DraraVan.Connectors.List.ListTypes.Issues, chkIssues.Checked);
            storeObjTypeSelection(DraraVan.Connectors.List.ListTypes.Hyperlinks, chkLinks.Checked);
            storeObjTypeSelection(DraraVan.Connectors.List.ListTypes.Tasks, chkTasks.Checked);
            storeObjTypeSelection(DraraVan.Connectors.List.ListTypes.Calendar, chkCalendarItems.Checked);
            storeObjTypeSelection(DraraVan.Connectors.List.ListTypes.Documents, chkDocuments.Checked);
			storeObjTypeSelection(DraraVan.Connectors.List.ListTypes.Images, chkImages.Checked);

            // Returns true on every call. Whether the stage may advance is decided by the model's
            // calculateCompleted, which needs at least one type when TypeSelectionRequired is set.
            return true;
        }

        /// <summary>
        /// Pushes the data from the model into the UI controls
        /// </summary>
        protected override void modelToUI()
        {
            StageSelectObjectTypes model = _stageModel as StageSelectObjectTypes;

            // Clearing first leaves a box unchecked when its type is no longer in the model.
            // Changing Checked raises CheckedChanged, so handleDataEntry also runs for each box
            // whose state actually changes here.
            setCheckStateForAll(false);

            // Each type in the model checks its box. A duplicate in the list just checks the same
            // box again.
            foreach (DraraVan.Connectors.List.ListTypes type in model.SyncDefinition.ObjectTypes)
            {
                selectType(type);
            }
        }

        /// <summary>
        /// Sets all of the checkboxes to a specific state
        /// </summary>
        /// <param name="state"></param>
        private void setCheckStateForAll(bool state)
        {
            chkAnnouncements.Checked = state;
            chkCalendarItems.Checked = state;
            chkDocuments.Checked = state;
            chkLinks.Checked = state;
            chkIssues.Checked = state;
            chkTasks.Checked = state;
			chkImages.Checked = state;
        }

        /// <summary>
        /// Checks the checkbox for a specific type
        /// </summary>
        /// <param name="type"></param>
        private void selectType(DraraVan.Connectors.List.ListTypes type)
        {
            // A type with no case here has no checkbox, so it is skipped and not shown, although
            // it stays in the model.
            switch (type)
            {
                case DraraVan.Connectors.List.ListTypes.Announcements:
                    chkAnnouncements.Checked = true;
                    break;
                case DraraVan.Connectors.List.ListTypes.Calendar:
                    chkCalendarItems.Checked = true;
                    break;
                case DraraVan.Connectors.List.ListTypes.Documents:
                    chkDocuments.Checked = true;
                    break;
                case DraraVan.Connectors.List.ListTypes.Hyperlinks:
                    chkLinks.Checked = true;
                    break;
                case DraraVan.Connectors.List.ListTypes.Issues:
                    chkIssues.Checked = true;
                    break;
                case DraraVan.Connectors.List.ListTypes.Tasks:
                    chkTasks.Checked = true;
                    break;
				case DraraVan.Connectors.List.ListTypes.Images:
					chkImages.Checked = true;
					break;
            }
        }

        /// <summary>
        /// Stores the appropriate object type selection to the model
        /// </summary>
        /// <param name="type"></param>
        /// <param name="isChecked"></param>
        private void storeObjTypeSelection(DraraVan.Connectors.List.ListTypes type, bool isChecked)
        {
            // Goes through the one-argument overloads, which pass silent as true; the model
            // ignores that flag either way.
            if (isChecked)
                (this._stageModel as StageSelectObjectTypes).AddObjectType(type);
            else
                (this._stageModel as StageSelectObjectTypes).RemoveObjectType(type);
        }

        /// <summary>
        /// Each of the seven handlers below does only this: it reports the edit through
        /// handleDataEntry, whichever box changed.
        /// </summary>
        private void chkTasks_CheckedChanged(object sender, EventArgs e)
        {
            handleDataEntry();
        }

        private void chkCalendarItems_CheckedChanged(object sender, EventArgs e)
        {
            handleDataEntry();
        }

        private void chkIssues_CheckedChanged(object sender, EventArgs e)
        {
            handleDataEntry();
        }

        private void chkAnnouncements_CheckedChanged(object sender, EventArgs e)
        {
            handleDataEntry();
        }

        private void chkLinks_CheckedChanged(object sender, EventArgs e)
        {
            handleDataEntry();
        }

        private void chkDocuments_CheckedChanged(object sender, EventArgs e)
        {
            handleDataEntry();
        }

        private void chkImages_CheckedChanged(object sender, EventArgs e)
        {
            handleDataEntry();
        }
    }
}
