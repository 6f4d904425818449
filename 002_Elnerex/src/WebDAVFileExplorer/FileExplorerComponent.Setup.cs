/*
 * Sets up the add-in and takes it down again. AddBusinessType creates the business type helper,
 * registers the folder and file types, and subscribes to their added and refresh events. It then
 * asks the host for an object-added document event and builds a Home tab ribbon group with three
 * command buttons. Dispose(bool) reverses most of this: it clears the custom credentials, deletes
 * the buttons, releases the commands, disposes the business types and unhooks the object-added
 * event. m_disposed makes any later call return at once.
 */
using System;
using Elnerex.MindManager.Interop;

namespace Elnerex.WebDAVFileExplorer
{
    /// <summary>
    /// Registers the folder and file business types, hooks the host's events and creates the
    /// add-in's commands; Dispose takes them down again.
    /// </summary>
    partial class FileExplorerComponent
    {
        /// <summary>
        /// The owner name passed to the host for all three commands, so the commands are told apart
        /// only by their second name.
        /// </summary>
        private const string m_progId = "Elnerex.WebDav.FileExplorer.6";
        private const string m_groupUri = "http://elnerex.com/2007/WebDAV/FileExplorer/Ribbon";

        private FileExplorerBusinessType m_fileExplorerBusinessType;
        private Event m_objectAdded;
        private Command m_BTselectfoldercommand;
        private Command m_refreshcommand;
        private Command m_businessTopicCommand;
        private Controls m_controls;
        private bool m_disposed;

        private void AddBusinessType()
        {
            m_fileExplorerBusinessType = new FileExplorerBusinessType(m_app);
            m_WebDAVFolderBusinessType = m_fileExplorerBusinessType.AddFolderBusinessType(m_BTFolderUri);
            m_WebDAVFileBusinessType = m_fileExplorerBusinessType.AddFileBusinessType(m_BTFileUri);

            m_WebDAVFolderBusinessType.BusinessTopicAdded += new IBusinessTypeEvents_BusinessTopicAddedEventHandler(m_WebDAVFolderBusinessType_BusinessTopicAdded);
            m_WebDAVFolderBusinessType.Refresh += new IBusinessTypeEvents_RefreshEventHandler(m_WebDAVFolderBusinessType_Refresh);
            m_WebDAVFileBusinessType.Refresh += new IBusinessTypeEvents_RefreshEventHandler(m_WebDAVFileBusinessType_Refresh);

            // Subscribed once for the add-in's lifetime; Dispose unhooks Fire and releases this
            // object.
            m_objectAdded = m_app.Events.AddDocumentEvent((int)MmDocumentEventFlags.mmEventFlagObjectAdded, false, true, null);
            m_objectAdded.Fire += new IEventEvents_FireEventHandler(m_objectAdded_Fire);

            AddCommands();
        }

        private void AddCommands()
        {
            string installationfolder = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            m_controls = m_app.Ribbon.Tabs.FindRibbonTab(MmRibbonTab.mmRibbonTabHome).Groups
                .Add(0, Commons.GetResourceString("fileExplorerCaption"), m_groupUri, "").GroupControls;

            m_BTselectfoldercommand = m_app.Commands.Add(m_progId, "SelectFolder");
            m_BTselectfoldercommand.Caption = Commons.GetResourceString("fileExplorerCaption");
            m_BTselectfoldercommand.ToolTip = Commons.GetResourceString("selectFolder");
            // The icon path is built from the folder holding the executing assembly, not from the
            // current directory.
            m_BTselectfoldercommand.ImagePath = installationfolder + @"\sys\folder_local.png";
            m_BTselectfoldercommand.UpdateState += new ICommandEvents_UpdateStateEventHandler(m_BTselectfoldercommand_UpdateState);
            m_BTselectfoldercommand.Click += new ICommandEvents_ClickEventHandler(m_BTselectfoldercommand_Click);
            m_controls.AddButton(m_BTselectfoldercommand);

            m_refreshcommand = m_app.Commands.Add(m_progId, "Refresh");
            m_refreshcommand.Caption = Commons.GetResourceString("refresh");
            // Refresh reuses the select-folder UpdateState handler, so the two buttons are enabled
            // and disabled by the same rule.
            m_refreshcommand.UpdateState += new ICommandEvents_UpdateStateEventHandler(m_BTselectfoldercommand_UpdateState);
            m_refreshcommand.Click += new ICommandEvents_ClickEventHandler(m_refreshcommand_Click);
            m_controls.AddButton(m_refreshcommand);

            m_businessTopicCommand = m_app.Commands.Add(m_progId, "Detach");
            m_businessTopicCommand.Caption = string.Format(Commons.GetResourceString("mbusinessTopicCommandCaption"), Commons.GetResourceString("fileExplorerCaption"));
            m_businessTopicCommand.UpdateState += new ICommandEvents_UpdateStateEventHandler(m_businessTopicCommand_UpdateState);
            m_businessTopicCommand.Click += new ICommandEvents_ClickEventHandler(m_businessTopicCommand_Click);
            m_controls.AddButton(m_businessTopicCommand);
        }

        /// <summary>
        /// Adds a pending File Explorer folder topic under the selected topic, as a map part does;
        /// giving it the folder business type makes the host raise BusinessTopicAdded, which asks for the folder.
        /// </summary>
        void m_BTselectfoldercommand_Click()
        {
            try
            {
                // When nothing is selected, the new topic goes under the central topic.
                Topic parent = m_app.ActiveDocument.Selection.PrimaryTopic ?? m_app.ActiveDocument.CentralTopic;
                Topic aTopic = parent.AddSubTopic(Commons.GetResourceString("fileExplorerCaption"));
                Commons.MakeFileExplorerBTopic(ref aTopic);
                // The "Y" attribute marks the topic as a pending map-part folder, one that has no
                // folder chosen yet.
                aTopic.GetAttributes(Commons.FEBT_URI).SetAttributeValue("FEMapPart", "Y");
                // Set last, after the attributes, because assigning the URI is what makes the host
                // raise BusinessTopicAdded.
                aTopic.BusinessTopic.BusinessTypeUri = m_BTFolderUri;
            }
            catch (Exception exc)
            {
                // Errors are passed to HandleError instead of being thrown back into the host's
                // click call.
                Utility.HandleError(exc);
            }
        }

        /// <summary>
        /// Refreshes the map's pending folder topics in one transaction.
        /// </summary>
        void m_refreshcommand_Click()
        {
            Transaction transaction = m_app.ActiveDocument.NewTransaction(Commons.GetResourceString("refresh"));
            // The refresh is kept out of the undo history. The actual work is done in
            // transaction_Execute, which runs once Start is called.
            transaction.IsUndoable = false;
            transaction.Execute += new ITransactionEvents_ExecuteEventHandler(transaction_Execute);
            transaction.Start();
        }

        void m_businessTopicCommand_Click()
        {
            DetachfromFileExplorer();
        }

        private void Dispose(bool disposing)
        {
            if (m_disposed)
                return;
            if (disposing)
            {
                DisposeCustomNetworkCredentials();
                foreach (Command command in new Command[] { m_BTselectfoldercommand, m_refreshcommand, m_businessTopicCommand })
                {
                    // Each button is found by its command's caption, so the caption must not
                    // change after AddCommands.
                    int index = m_controls.FindByName(command.Caption);
                    if (index > 0)
                        m_controls[index].Delete();
                    // Every command is released, whether or not its button was found.
                    Utility.Release(command);
                }
                m_fileExplorerBusinessType.Dispose();
                // Removing a new delegate instance works because delegate removal matches on
                // target and method.
                m_objectAdded.Fire -= new IEventEvents_FireEventHandler(m_objectAdded_Fire);
                Utility.Release(m_objectAdded);
            }
            // Set even when disposing is false, so a later call does nothing.
            m_disposed = true;
        }
    }
}
