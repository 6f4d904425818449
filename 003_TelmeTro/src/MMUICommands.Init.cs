using Elnerex.MindManager.Interop;

namespace TelmeTro
{
    partial class MMUICommands
    {
        /// <summary>
        /// The SharePoint drop-down button, one command shown in the queries group and in the send
        /// group of the Home tab, with its menu entries, Help and About last. A button left from an
        /// earlier start is removed first.
        /// </summary>
        private void initializeUICommands()
        {
            Application app = MMAppContext.Instance.MMApp;
            _mainSPAICommand = app.Commands.Add(Connect.ProgId, "SharePoint");
            _mainSPAICommand.Caption = Res.Cmd_MainButton_Title;
            _mainCmdUpdateState = new ICommandEvents_UpdateStateEventHandler(_mainSPAICommand_UpdateState);
            _mainCmdUpdateCommand = new ICommandEvents_UpdateCommandEventHandler(_mainSPAICommand_UpdateCommand);
            _mainSPAICommand.UpdateState += _mainCmdUpdateState;
            _mainSPAICommand.UpdateCommand += _mainCmdUpdateCommand;

            ribbonTab homeTab = app.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabHome);
            RibbonGroup queriesGroup = homeTab.Groups.FindRibbonGroupByUri(ribbonQueriesGroupUri);
            removeSpaiRibbonCommand(queriesGroup);
            _mainSPAIDropdown = addButtonToRibbon(queriesGroup);
            _mainSPAIDropdown.Controls.AddSeparator();
            this.Add(Res.Cmd_Help_Title, "", "", "", MMUICommand.CommandScope.Universal, new MMUICommand.commandCallback(help), _mainSPAIDropdown.Controls);
            this.Add(Res.Cmd_About_Title, "", "", Res.Cmd_About_Accelerator, MMUICommand.CommandScope.Universal, new MMUICommand.commandCallback(about), _mainSPAIDropdown.Controls);

            RibbonGroup sendGroup = homeTab.Groups.FindRibbonGroupByUri(ribbonSendToGroupUri);
            removeSendRibbonCommand(sendGroup);
            _taskSPAIDropdown = addButtonToRibbon(sendGroup);
        }
    }
}
