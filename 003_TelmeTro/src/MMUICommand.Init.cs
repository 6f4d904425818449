using System;
using Elnerex.MindManager.Interop;

namespace TelmeTro
{
    /// <summary>
    /// One ribbon or menu entry of the add-in: a host command with the entry's caption, tooltip and
    /// scope, whose click calls the handler it was made with.
    /// </summary>
    partial class MMUICommand
    {
        private commandCallback _commandMethod;

        public MMUICommand(string cmdName, string cmdShortToolTip, string cmdLongToolTip, string accelerator,
            CommandScope cmdScope, commandCallback commandMethod, Controls ctrlCollection, MmDynamicMenu dynamicMenu)
        {
            _commandMethod = commandMethod;
            InitUICommand(cmdName, cmdShortToolTip, cmdLongToolTip, accelerator, cmdScope, ctrlCollection, dynamicMenu);
        }

        /// <summary>
        /// The caption carries the accelerator on its second line, as the host's key tips expect.
        /// </summary>
        private void InitUICommand(string cmdName, string cmdShortToolTip, string cmdLongToolTip, string accelerator,
            CommandScope cmdScope, Controls ctrlCollection, MmDynamicMenu dynamicMenu)
        {
            _commandName = cmdName;
            _cmdScope = cmdScope;
            _mmCommand = MMAppContext.Instance.MMApp.Commands.Add(Connect.ProgId, cmdName);
            _mmCommand.Caption = Utils.IsBlank(accelerator) ? cmdName : cmdName + "\n" + accelerator;
            _mmCommand.ToolTip = Utils.IsBlank(cmdLongToolTip) ? cmdShortToolTip : cmdShortToolTip + "\n" + cmdLongToolTip;

            m_Click = new ICommandEvents_ClickEventHandler(cmd_Click);
            m_UpdateState = new ICommandEvents_UpdateStateEventHandler(cmd_UpdateState);
            m_UpdateCommand = new ICommandEvents_UpdateCommandEventHandler(_mmCommand_UpdateCommand);
            _mmCommand.Click += m_Click;
            _mmCommand.UpdateState += m_UpdateState;
            _mmCommand.UpdateCommand += m_UpdateCommand;

            addToUI(ctrlCollection, "", "", dynamicMenu);
        }

        private void cmd_Click()
        {
            try
            {
                _commandMethod();
            }
            catch (Exception ex)
            {
                ErrorHandling.HandleException(ex, _commandName + ": " + ex.Message, true);
            }
        }
    }
}
