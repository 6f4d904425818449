#region Using Directives

using System;
using System.Collections.Generic;
using System.IO;
using Elnerex.MindManager.Interop;

#endregion

namespace Elnerex.MmExcelExportAddIn
{
    /// <summary>
    /// Represents the "Send to Excel" MindManager menu command.
    /// </summary>
    internal class InteractiveSendToExcelCommand : InteractiveCommandBase, IDisposable
    {
        #region Private Members

        private const string _smallImageFilename = "DocCSV_16x16.png";
        private const string _largeImageFilename = "DocCSV_32x32.png";
        private const string _fileExtension = "csv";
        private const string _internalMenuCommandName = "SendToExcelCommand";

        private const string _progId = "Elnerex.MmExcelExportAddIn.Connect";
        private const string _ribbonGroupUri = "http://www.elnerex.com/MindManager/Ribbon/2007/SendToGroup";

        private Command _menuCommand;
        private Control _ribbonControl;

        #endregion

        #region Constructors

        /// <summary>
        /// Prevent external creation
        /// </summary>
        private InteractiveSendToExcelCommand()
        {
        }

        /// <summary>
        /// Creates the host command, hooks its events and puts it on the ribbon.
        /// </summary>
        /// <param name="addIn">Excel Export Addin</param>
        public InteractiveSendToExcelCommand(ExcelExportAddIn addIn) : base(addIn)
        {
            _menuCommand = _application.Commands.Add(_progId, _internalMenuCommandName);
            _menuCommand.Caption = MmExcelExportAddIn.SendToExcelCommandCaption;
            _menuCommand.ToolTip = MmExcelExportAddIn.SendToExcelCommandToolTip;
            // The icons ship beside the add-in's assembly.
            string folder = Path.GetDirectoryName(typeof(InteractiveSendToExcelCommand).Assembly.Location);
            _menuCommand.ImagePath = Path.Combine(folder, _smallImageFilename);
            _menuCommand.LargeImagePath = Path.Combine(folder, _largeImageFilename);
            _menuCommand.Click += OnClick;
            _menuCommand.UpdateState += OnUpdateState;

            RibbonGroup group = _application.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabHome).Groups.FindRibbonGroupByUri(_ribbonGroupUri);
            _ribbonControl = group.GroupControls.AddButton(_menuCommand, 0);
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Takes the command off the ribbon and unhooks its events.
        /// </summary>
        public void Dispose()
        {
            if (_ribbonControl != null)
            {
                _ribbonControl.Delete();
                _ribbonControl = null;
            }
            if (_menuCommand != null)
            {
                _menuCommand.Click -= OnClick;
                _menuCommand.UpdateState -= OnUpdateState;
                _menuCommand = null;
            }
        }

        #endregion

        #region Command event handlers

        /// <summary>
        /// Update "Send to Excel" command state.
        /// </summary>
        private void OnUpdateState(ref bool isEnabled, ref bool isChecked)
        {
            // The command stays disabled unless IsCommandEnabled passes and the selection reduces
            // to at least one topic. The selection is reprocessed on every state update.
            isChecked = false;
            isEnabled = false;
            if(IsCommandEnabled())
            {
                List<Topic> topicsToExport = ProcessSelection();
                isEnabled = (null != topicsToExport) && (topicsToExport.Count > 0);
            }
        }

        /// <summary>
        /// Respond to "Send to Excel" button click.
        /// </summary>
        private void OnClick()
        {
            // display Save dialog box and exit if user pressed Cancel.
            string filePath = String.Empty;

            // Passing false makes the suggested file name come from the primary topic. The
            // selection is processed only after the user confirms a path.
            if (ExcelExportUtilities.GetFilePath(false, _application, _fileExtension, out filePath))
            {
                List<Topic> topicsToExport = ProcessSelection();
                Execute(_application.ActiveDocument, topicsToExport, LockableOptions.FloatingTopics,
                        filePath, true, _enableTaskInfoExport, true);
            }
        }

        #endregion

        #region Private Methods
        /// <summary>
        /// Returns true when any ancestor of the topic, not the topic itself, is in the selection.
        /// Each call climbs one parent and stops at a topic without a parent, so recursion depth
        /// equals the topic's level.
        /// </summary>
        private bool IsParentTopicSelected(Topic topic, Selection selection)
        {
            Topic parentTopic = topic.ParentTopic;
            if (parentTopic == null)
            {
                return false;
            }

            if (selection[parentTopic])
            {
                return true;
            }

            //For the case in question consider that the list is traversed from root a child node of some other child node of root
            //will have all its parent nodes in the list before itself otherwise it wouldn't have been returned by ProcessSelection.
            //Hence we don't need to traverse all the parent to root because if root is in the list it will first encounter
            //all of its children and this method will return true when that child node is under process.
            return IsParentTopicSelected(parentTopic, selection);
        }

        /// <summary>
        /// Get the list of topics which are to be exported.
        /// </summary>
        private List<Topic> ProcessSelection()
        {
            Document doc = _application.ActiveDocument;

            // exit early if no selection
            Selection currentSelection = doc.Selection;
            // A missing or empty selection returns null rather than an empty list, so callers must
            // check for both.
            if (null == currentSelection || currentSelection.Count == 0)
                return null;

            // create the list of topics to export
            List<Topic> topicsToExport = new List<Topic>();

            // iterate the selection topics and get the root most selected topic in all branches to be on the safe side
            // need to the check case that we might be having a situation like this
            //Consider topic comman selection root
            //                              /|\
            //                              c1 c2 c3
            //                                 .  .  .
            //and Selection contains c1 c3
            //  Topic triviality fails since triviality of c1 is required to know triviality of comman
            //  Topic uncheckedChildrenAndLinks fail since triviality of c1 is required in order to set the
            //  IncludeTopic flag of comman which will then be used to know the value of uncheckedChildrenAndLinks
            //  of selection.
            //Similarly if we consider c3 we fall in a problem. So the problem arrises if we select any child of a selected
            //node.

            //Condition for finding the correct root topic.
            //Consider topic1 is an ancestor of topic2 and both are selected. and traverse the selected node of the document.
            // if topic1 comes before topic2 we should not export topic2
            foreach (Topic topic in currentSelection)
            {
                // Keeps only selected topics that have no selected ancestor, so each branch is
                // exported once. Selecting c1 and one of its grandchildren yields just c1;
                // selecting c1 and c3 yields both.
                if (false == IsParentTopicSelected(topic, currentSelection))
                {
                    topicsToExport.Add(topic);
                }
            }
            return topicsToExport;
        }
        #endregion
    }
}
