using Elnerex.MindManager.Interop;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TelmeTro.MMHelpers;
using System.IO;
using System.Runtime.InteropServices;

namespace TelmeTro
{
    partial class MMUICommand
    {
        #region Properties

        private ICommandEvents_ClickEventHandler m_Click;
        private ICommandEvents_UpdateStateEventHandler m_UpdateState;
        private ICommandEvents_UpdateCommandEventHandler m_UpdateCommand;
        private Command _mmCommand = null;
        private string _commandName = "";
        private CommandScope _cmdScope;
        private bool _useAllSelectedToDetermineState = false;
        public bool UseAllSelectedToDetermineState
        {
            get { return _useAllSelectedToDetermineState; }
            set { _useAllSelectedToDetermineState = value; }
        }
        
        #endregion
        /// <summary>
        /// This URI is public and constant, so it can be compared against custom properties on
        /// topics and maps.
        /// </summary>
        public const string MMCoreCustomPropsBusTypeUri = @"http://www.elnerex.com/MindManager/BusinessTypeCoreCustomProperties";
        
        #region Properties Accessors
        public string CommandName
        {
            get { return _commandName; }
            set { _commandName = value; }
        }
        public Command MmCommand
        {
            get { return _mmCommand; }
            set { _mmCommand = value; }
        }
        #endregion
        #region Functions
        private bool isSelectedTopicInCommandScope(bool defaultState)
        {
            bool retVal = defaultState;
            Topic selTopic = MMUtils.GetSelectedTopic();
            try 
            {
                // The selected topic may be null, which DoesContextFitCommandScope handles. The
                // defaultState argument is ignored here and true is passed instead.
                retVal = MMUICommand.DoesContextFitCommandScope(_cmdScope, selTopic, true);
            }
            finally
            {
                // The topic is released in finally so the COM reference is freed even when the
                // scope check throws.
                if (selTopic != null) ComUtilities.Release(selTopic);
            }
            
            return retVal;
        }
        private bool areAnySelectedTopicsInCommandScope(bool defaultState)
        {
            bool retVal = defaultState;
            List<Topic> selTopics = MMUtils.GetSelectedTopics();
            try
            {
                foreach (Topic selTopic in selTopics)
                {
                    // The per-topic check passes defaultState, which callers set to false, so the
                    // loop stops at the first topic that fits the scope.
                    retVal = MMUICommand.DoesContextFitCommandScope(_cmdScope, selTopic, defaultState);
                    if (retVal)
                        break;
                }

                // When no selected topic fits, including an empty selection, the scope is tested
                // with a null topic, so Universal, None and MapHasSPTopics can still enable the
                // command.
                if (!retVal)
                {
                    retVal = MMUICommand.DoesContextFitCommandScope(_cmdScope, null, defaultState);
                }
            }
            finally
            {
                // Every topic from GetSelectedTopics is released here, even after an early break,
                // so no COM reference is left behind.
                foreach (Topic selTopic in selTopics)
                {
                    if (selTopic != null) ComUtilities.Release(selTopic);
                }
            }

            return retVal;
        }
        /// <summary>
        /// There are different scopes at which various commands apply.
        /// </summary>
        public static bool DoesContextFitCommandScope(MMUICommand.CommandScope cmdScope, Topic selectedTopic, bool defaultState)
        {
            bool retVal = false;
            
            //specifically needed for Startup.  Most initial state info requires selectedTopic to not be null.
            if (selectedTopic == null && cmdScope != MMUICommand.CommandScope.MapHasSPTopics)
            {
                if (cmdScope == MMUICommand.CommandScope.Universal || cmdScope == MMUICommand.CommandScope.None)
                {
                    // With no topic, Universal and None enable the command unless the active
                    // document is a flowchart.
                    retVal = MMAppContext.Instance.MMApp.ActiveDocument.IsFlowchart ? false : true;
                }
                else
                {
                    retVal = false;
                }
                
            }
            else switch (cmdScope)
            {
                case CommandScope.MapHasSPTopics:
                    // The document comes from the application each time it is needed, and this
                    // reference is released in finally.
                    Document doc = MMAppContext.Instance.MMApp.ActiveDocument;
                    try
                    {
                        // The second argument is passed through to MapContainsSPMapParts without
                        // change.
                        retVal = MMUtils.MapContainsSPMapParts(doc, true);
                    }
                    finally
                    {
                        if (doc != null)
                            ComUtilities.Release(doc);
                    }
                    break;
                case CommandScope.AllTopics:
                    retVal = true;
                    break;
                case CommandScope.AllSPCTopics:
                    retVal = MMTopic.IsSynchronizedTopic(selectedTopic) || MMTopic.IsSPAIMapPart(selectedTopic);
                    break;
                case CommandScope.SyncedTopics:
                    retVal = MMTopic.IsSynchronizedTopic(selectedTopic);
                    break;
                case CommandScope.SiteTopics:
                    retVal = MMTopic.IsSiteTopic(selectedTopic);
                    break;
                case CommandScope.ListTopics:
                    retVal = MMTopic.IsListTopic(selectedTopic);
                    break;
                case CommandScope.AllSPContainerTopics:
                    retVal = MMTopic.IsSPContainerTopic(selectedTopic);
                    break;
                case CommandScope.SPAIMapParts:
                    retVal = MMTopic.IsSPAIMapPart(selectedTopic);
                    break;
                case CommandScope.AllNonSPCTopics:
                    retVal = !MMTopic.IsSynchronizedTopic(selectedTopic) && !MMTopic.IsSPAIMapPart(selectedTopic);
                    break;
                case CommandScope.AllNonBusinessTopics:
                    retVal = !MMTopic.IsBusinessTopic(selectedTopic);
                    break;
                case CommandScope.AllObject:
                    retVal = true;
                    break;
                case CommandScope.Universal:
                    retVal = true;
                    break;
                case CommandScope.None:
                    // A null topic never reaches this case, because nulls are handled above, so
                    // only the flowchart test decides the result.
                    retVal = selectedTopic == null || !selectedTopic.IsFlowchart;
                    break;
                default:
                    // ReadTopics, UnreadTopics and any unlisted scope fall back to defaultState.
                    retVal = defaultState;
                    break;
            }

            return retVal;
        }
        public enum CommandScope
        {
            None, //same effect as universal, except needs to use selectedTopic to determine if the command should be enabled.
            SPAIMapParts,  //This isn't really useful, but here for completeness.  Two groups, a combination, and columns, Map Part Topic
            SyncedTopics, //Read/write-back/Enter+Configure Links/Clear Links/Add to Publishing Queue/Manage Files
            SiteTopics, //New List/Import Content Source
            ListTopics, //Refresh/open in browser/Open in Browser to Selected Settings/Transform into Tasks/Import Tasks From/Set As Default List
            ReadTopics,
            UnreadTopics,
            AllSPContainerTopics, //Site topic or List Topic, Map Part Topic
            AllSPCTopics, //Synchronized Topics or Auto-Created Map Part Topics.
            AllNonSPCTopics, //Has to exist to be able to have UIDisabled turned on/off
            AllNonBusinessTopics, //Business Attributes
            AllTopics,
            AllObject, //Add Attachments: Files/Links 
            MapHasSPTopics, //Open all.  For simplictity, Site Topics and list topics are listed here, though technically they don't have to be.
            Universal, //Settings, spconfig, logs, etc
        };//_cmdScope
        public delegate void commandCallback();
        #endregion
        /// <summary>
        /// Event handlers must be detached from the COM command before it is released. Each field
        /// is set to null so a second CleanUp call does nothing.
        /// </summary>
        public void CleanUp()
        {
            try
            {
                if (_mmCommand != null)
                {
                    if (m_UpdateState != null)
                    {
                        // The handler is removed from the command's event,
                        // so the handler does not keep the COM command alive.
                        _mmCommand.UpdateState -= m_UpdateState;
                        m_UpdateState = null;

                    }
                    if (m_UpdateCommand != null)
                    {
                        _mmCommand.UpdateCommand -= m_UpdateCommand;
                        m_UpdateCommand = null;
                    }
                    if (m_Click != null)
                    {
                        _mmCommand.Click -= m_Click;
                        m_Click = null;
                    }
                    if (_mmCommand != null)
                        ComUtilities.Release(_mmCommand);

                    _mmCommand = null;

                }
            }
            catch (Exception ex)
            {
                // Failures are logged and not rethrown, so cleanup of other commands can still
                // run.
                string msg = "Unable to cleanup UI command";
                // _mmCommand may already be null if the failure came after its release.
                if (_mmCommand != null)
                    msg += " " + _mmCommand.Caption;
                Logging.LogException(ex, msg);
            }
        }
        /// <summary>
        /// This Command object has to be added to the UI to be able to listen to MindManager events
        /// </summary>
        /// <param name="ctrls"></param>
        /// <param name="smallImagePath"></param>
        /// <param name="largeImagePath"></param>
        /// <param name="dynamicMenu"></param>
        private void addToUI(Controls ctrls, string smallImagePath, string largeImagePath, MmDynamicMenu dynamicMenu)
        {
            // An image path is only applied when the file exists. A missing large image is skipped
            // without a log entry.
            if (!Utils.IsBlank(largeImagePath) && File.Exists(largeImagePath))
                _mmCommand.LargeImagePath = largeImagePath;

            if (!Utils.IsBlank(smallImagePath) && File.Exists(smallImagePath))
                _mmCommand.ImagePath = smallImagePath;
            else
                Logging.LogError("Unable to find command images");
            // A null control collection leaves the command off the toolbar, but it keeps its image
            // and dynamic menu settings.
            if (ctrls != null)
                ctrls.AddButton(_mmCommand, 0);

            if (dynamicMenu != MmDynamicMenu.mmDynamicMenuNone)
                _mmCommand.SetDynamicMenu(dynamicMenu, true);

        }
        /// <summary>
        /// The checks run in order. A disabled or expired add-in wins over everything else, then
        /// Universal scope, then whether there is an active, editable document, and only then the
        /// selection.
        /// </summary>
        private void cmd_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            if (!MMAppContext.Instance.AddInEnabled || MMAppContext.Instance.MMApp.GetProductExpired())
            {
                pEnabled = false;
                return;
            }
            // Universal commands, such as settings and logs, stay enabled even with no open
            // document.
            if (_cmdScope == CommandScope.Universal)
            {
                pEnabled = true;
                return;
            }
            // This check must come before IsEditable, which would fail on a null document.
            if (MMAppContext.Instance.MMApp.ActiveDocument == null)
            {
                pEnabled = false;
                return;
            }
            if (!MMAppContext.Instance.MMApp.ActiveDocument.IsEditable)
            {
                pEnabled = false;
                return;
            }
            // With this flag set, one matching topic among several selected ones is enough to
            // enable the command. Otherwise only the single selected topic decides.
            if (_useAllSelectedToDetermineState)
            //use this where the command would allow an action if one topic matches.  Say an enabled Open Site in Browser, where they've clicked a List
            // They're still going to be able to open the site from there selected list topic ( 1 of 3 selected ), so over the 3 selected, say ok, even though it hasn't met the normal requirement
            // of all selected, or only selected.  It's too confusing to have some menus enabled and some not, so everything is enabled together with these 3.
            {
                // Passing false means that with no match the command ends up disabled and is not
                // left enabled from an earlier state.
                pEnabled = areAnySelectedTopicsInCommandScope(false);
            }
            else
            {
                pEnabled = isSelectedTopicInCommandScope(false);
            }
            //pEnabled is already being set when defaultState is passed in as false in both of the above.  This prevents a pnabled being left set to true
            
        }
        private void InitUICommand(string cmdName, string cmdShortToolTip, string cmdLongToolTip, string accelerator, CommandScope cmdScope, Controls ctrlCollection)
        {
            // This overload sets no dynamic menu.
            this.InitUICommand(cmdName, cmdShortToolTip, cmdLongToolTip, accelerator, cmdScope, ctrlCollection, MmDynamicMenu.mmDynamicMenuNone);
        }

        private void _mmCommand_UpdateCommand()
        {
            // The command is shown in dynamic menus only when the edition is
            // mmEdition17Enterprise.
            _mmCommand.VisibleInDynamicMenu = MMAppContext.Instance.MMApp.Edition == MmEdition.mmEdition17Enterprise;
        }
    }
}
