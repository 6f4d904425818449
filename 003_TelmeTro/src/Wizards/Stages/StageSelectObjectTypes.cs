using System;
using System.Windows.Forms;
using System.Collections.Generic;


namespace TelmeTro.Wizards.Stages
{
    /// <summary>
    /// The wizard stage for selecting the list types to synchronize
    /// </summary>
    internal class StageSelectObjectTypes : BaseSyncDefStage
    {
        /// <summary>
        /// Defaults to true, so the page stays incomplete until at least one type is chosen, unless
        /// a caller turns this off.
        /// </summary>
        private bool _typeSelectionRequired = true;
        private bool _allowMultiSelection = true;
        private const string StageKey = "SelectObjType";

        /// <summary>
        /// Determines whether or not a selection is required to advance to the next page of the wizard
        /// </summary>
        public bool TypeSelectionRequired
        {
            get { return _typeSelectionRequired; }
            set { _typeSelectionRequired = value; }
        }

        /// <summary>
        /// Determines whether or not we only allow a single object type to be selected, or multiple
        /// </summary>
        public bool AllowMultiSelect
        {
            get { return _allowMultiSelection; }
            set
            {
                _allowMultiSelection = value;
                // Rebuilds the stage info so the titles switch between the singular and plural
                // wording as soon as the mode changes.
                initializeStageInfo();
            }
        }

        /// <summary>
        /// Gets the summary text for the summary pane of the wizard
        /// </summary>
        public override string SummaryText
        {
            get
            {
                SummaryTextBuilder builder = new SummaryTextBuilder();
                // The plural header is used only for two or more types; with zero or one type the
                // singular header is shown.
                string header = _syncDef.ObjectTypes.Count > 1
                        ? Res.Summary_ListTypes_Header : Res.Summary_ListType_Header;

                string text = "";

                builder.addTextLine(header, 1);

                // Writes one indented line per selected type, in the order the collection yields
                // them.
                foreach (DraraVan.Connectors.List.ListTypes objType in _syncDef.ObjectTypes)
                {
					text = SPUtils.GetListTypeDisplay( objType );
					builder.addTextLine(text, 1, Utils.DefaultSummaryIndent);
                }

                return builder.ToString();
            }
        }

        /// <summary>
        /// Removes all of the object types from the model
        /// </summary>
        public void ClearObjectTypes()
        {
            _syncDef.ObjectTypes.Clear();
        }

        /// <summary>
        /// Determines if a selected object type has been selected
        /// </summary>
        /// <param name="listType"></param>
        public bool IsObjectTypeSelected(DraraVan.Connectors.List.ListTypes listType)
        {
            return _syncDef.ObjectTypes.Contains(listType);
        }

        /// <summary>
        /// Adds a type to the sync definition
        /// </summary>
        /// <param name="objType"></param>
        public void AddObjectType(DraraVan.Connectors.List.ListTypes objType)
        {
            AddObjectType(objType, true);
        }

        /// <summary>
        /// Adds a type to the sync definition
        /// </summary>
        /// <param name="objType"></param>
        /// <param name="silent"></param>
        public void AddObjectType(DraraVan.Connectors.List.ListTypes objType, bool silent)
        {
            // Adding a type that is already present does nothing, so the list holds no duplicates
            // and handleModelUpdate runs only on a real change.
            if (!_syncDef.ObjectTypes.Contains(objType))
            {
                _syncDef.ObjectTypes.Add(objType);
                handleModelUpdate();
            }
        }

        /// <summary>
        /// Removes a type from a sync definiton
        /// </summary>
        /// <param name="objType"></param>
        public void RemoveObjectType(DraraVan.Connectors.List.ListTypes objType)
        {
            RemoveObjectType(objType, true);
        }

        /// <summary>
        /// Removes a type from a sync definiton
        /// </summary>
        /// <param name="objType"></param>
        /// <param name="silent"></param>
        public void RemoveObjectType(DraraVan.Connectors.List.ListTypes objType, bool silent)
        {
            // Removing a type that is not present does nothing and raises no model update.
            if (_syncDef.ObjectTypes.Contains(objType))
            {
                _syncDef.ObjectTypes.Remove(objType);
                handleModelUpdate();
            }
        }

        #region Abstract Overrides

        /// <summary>
        /// Determines if this page is actually completed
        /// </summary>
        protected override bool calculateCompleted()
        {
            bool retval = true;

            // With the requirement off, the page counts as completed even when no type is
            // selected.
            if (_typeSelectionRequired)
            {
                retval = _syncDef.ObjectTypes.Count > 0;
            }

            return retval;
        }

        /// <summary>
        /// Initializes the model's necessary display values
        /// </summary>
        protected override void initializeStageInfo()
        {
            // Only the titles differ between the two modes; the key stays StageKey either way.
            if (_allowMultiSelection)
                _stageInfo = new StageInfo(Res.Wiz_SelectTypes_ShortTitle, Res.Wiz_SelectTypes_LongTitle, "", StageKey);
            else
                _stageInfo = new StageInfo(Res.Wiz_SelectType_ShortTitle, Res.Wiz_SelectType_LongTitle, "", StageKey);
        }

        #endregion
    }
}
