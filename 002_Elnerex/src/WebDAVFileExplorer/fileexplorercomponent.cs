/*
 * Links map topics to folders and files, either on disk or behind an HTTP address, and fills the
 * map with child topics that describe their contents. A file or folder business topic that is
 * added with its FEMapPart attribute set to "Y" goes to HandleInsert. HandleInsert may offer the
 * parent topic's HTTP folder, or else shows a shell folder browser, then stores the chosen path as
 * the topic's hyperlink and hands it to FileSystemFetch or SharepointFetch. The refresh handlers
 * sort a topic's hyperlink the same way, testing first for an existing path on disk and then for
 * HTTP, and call the matching SmartRefresh method. The credential cache from the latest HTTP
 * insert is kept in a field and passed to later HTTP refreshes.
 */
using System;
using Elnerex.MindManager.Interop;
using System.Collections;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using System.Net;
using System.Security;
using System.IO;
using System.Resources;
using Elnerex.WebDAVFileExplorer.ShellLibrary;

namespace Elnerex.WebDAVFileExplorer
{
    partial class FileExplorerComponent : IDisposable
    {

        #region Private Variables

        /// <summary>
        /// Business type URI for a linked folder. The insert and refresh paths compare it by exact
        /// string equality, so it must match what stored topics carry.
        /// </summary>
        private const string m_BTFolderUri = "http://elnerex.com/2007/WebDAV/FileExplorer/Folder";
        /// <summary>
        /// Business type URI for a linked file. Every fetcher gets both URIs so that the child
        /// topics it creates receive the right type.
        /// </summary>
        private const string m_BTFileUri = "http://elnerex.com/2007/WebDAV/FileExplorer/File";

        private Elnerex.MindManager.Interop.Application m_app;

        private BusinessType m_WebDAVFolderBusinessType;
        private BusinessType m_WebDAVFileBusinessType;

        /// <summary>
        /// Topic that is being inserted. The business-topic-added handler sets it, and
        /// InsertBusinessTopic and MakeMapPartMutable read it, so those two depend on it being set
        /// first.
        /// </summary>
        private Topic m_basetopic;

        /// <summary>
        /// Credential cache taken from the most recent HTTP insert. It stays null until one runs,
        /// and each later insert replaces it. HTTP refreshes receive whatever it holds at that
        /// moment.
        /// </summary>
        private CredentialCache m_secondaryCache;

        /// <summary>
        /// Folder addresses recorded on each HTTP insert, with duplicates possible.
        /// DisposeCustomNetworkCredentials removes the Digest credentials for every entry from
        /// m_secondaryCache.
        /// </summary>
        private ArrayList m_CustomCredentialsCacheUriList;
        #endregion

        #region Public


        public FileExplorerComponent(Elnerex.MindManager.Interop.Application app)
        {
            m_app = app;
            // The resource manager is set before anything else because every user message here is
            // looked up through Commons.GetResourceString.
            Commons.ResourceObject = new System.Resources.ResourceManager("Elnerex.WebDAVFileExplorer.FileExplorer",
               System.Reflection.Assembly.GetExecutingAssembly());
            AddBusinessType();
            m_CustomCredentialsCacheUriList = new ArrayList();
        }

        #endregion
        #region Business type implementation, since its a custom business type implementation here refresh and onadded are custom implementations
        /// <summary>
        /// Handler for a newly added business topic. It remembers the topic in m_basetopic and runs
        /// the insert. On a WebException the user sees the hyperlink address and the topic is
        /// deleted if it still exists; any other error goes to Utility.HandleError.
        /// </summary>
        private void m_WebDAVFolderBusinessType_BusinessTopicAdded(Document pDocument, Topic pTopic)
        {
            try
            {
                m_basetopic = pTopic;

                InsertBusinessTopic(pTopic.Document);
            }
            catch (WebException exc)
            {
                // Both branches show the same resource message and delete the topic, so the
                // outcome does not depend on whether the message contains "404".
                if (exc.Message.IndexOf("404") != -1)
                {
                    MessageBox.Show(string.Format(Commons.GetResourceString("error405Hyperlink"), pTopic.Hyperlink.Address),
                                        Commons.GetResourceString("errorNoHyperlinkCaption"), MessageBoxButtons.OK,
                                        MessageBoxIcon.Error);
                    if (pTopic.IsValid)
                        pTopic.Delete();
                }
                else
                {
                    MessageBox.Show(string.Format(Commons.GetResourceString("error405Hyperlink"), pTopic.Hyperlink.Address),
                                        Commons.GetResourceString("errorNoHyperlinkCaption"), MessageBoxButtons.OK,
                                        MessageBoxIcon.Error);
                    if (pTopic.IsValid)
                        pTopic.Delete();
                }
            }
            catch (Exception exc)
            {
                Utility.HandleError(exc);
            }
            finally
            {
                Cursor.Current = Cursors.WaitCursor;
            }


        }

        #endregion
        #region Insert Events
        /// <summary>
        /// Works on m_basetopic rather than on the document argument. Only file or folder business
        /// topics whose FEMapPart attribute is "Y" are inserted. The flag is cleared before
        /// HandleInsert, so a later pass over the same topic no longer sees "Y" and skips it.
        /// </summary>
        private void InsertBusinessTopic(Document pDocument)
        {
            string businesstopicuri;
            businesstopicuri = m_basetopic.BusinessTopic.BusinessTypeUri;
            if (businesstopicuri == m_BTFileUri || businesstopicuri == m_BTFolderUri)
            {
                Cursor.Current = Cursors.WaitCursor;
                if ((m_basetopic.GetAttributes(Commons.FEBT_URI).GetAttributeValue("FEMapPart")) == "Y")
                {
                    MakeMapPartMutable();
                    HandleInsert(m_basetopic);
                }
                // The default cursor is restored only on the path that set the wait cursor; topics
                // of other types leave the cursor alone.
                Cursor.Current = Cursors.Default;
            }

        }

        #endregion
        #region Command Events

        void m_BTselectfoldercommand_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            pChecked = false;
            // Enabled whenever at least one document is visible; the command is never shown as
            // checked.
            pEnabled = m_app.VisibleDocuments.Count > 0;
        }

        void m_businessTopicCommand_UpdateState(ref bool pEnabled, ref bool pChecked)
        {
            pChecked = false;
            // pEnabled is written only for file explorer topics, and when no document is open. For
            // any other topic it keeps the value the caller passed in.
            if (m_app.ActiveDocument == null || Commons.IsFileExplorerBusinessTopic(m_app.ActiveDocument.Selection.PrimaryTopic))
                pEnabled = m_app.VisibleDocuments.Count > 0;
        }


        /// <summary>
        /// Strips the file explorer attributes from every topic in the active selection. Selected
        /// objects that are not topics are skipped.
        /// </summary>
        private void DetachfromFileExplorer()
        {
            Selection aSelection = m_app.ActiveDocument.Selection;
            foreach (object bjSelection in aSelection)
            {
                if (bjSelection is Topic)
                {
                    Topic aTopic = (Topic)bjSelection;
                    DetachfromFileExplorer(aTopic);
                }
            }
        }

        private static void DetachfromFileExplorer(Topic atopic)
        {
            // Deletes every attribute under Commons.FEBT_URI, including the FEMapPart flag that
            // the insert and refresh paths read.
            atopic.GetAttributes(Commons.FEBT_URI).DeleteAll();
        }

        /// <summary>
        /// Refreshes every linked folder in the active document, then releases the document
        /// reference it was handed.
        /// </summary>
        private void transaction_Execute(Document pDocument)
        {
            StartBackGroundRefresh(0);
            Utility.Release(pDocument);

        }

        /// <summary>
        /// Wrapper with no arguments around the refresh of all linked folders. Any exception that
        /// reaches it is passed to Utility.Release.
        /// </summary>
        void StartBackGroundRefresh()
        {
            try
            {
                StartBackGroundRefresh(0);

            }
            catch (Exception exc)
            {
                Utility.Release(exc);
            }
        }

        /// <summary>
        /// Walks all topics of the active document and refreshes each folder business topic whose
        /// FEMapPart attribute is "Y". Each topic's COM reference is released after its check, and
        /// the document and the range are released at the end. An exception ends the walk without
        /// any message, and the remaining references are then not released here.
        /// </summary>
        private void StartBackGroundRefresh(int pI)
        {
            try
            {
                Document aDocument = m_app.ActiveDocument;

                Range myRange = (Range)((IDocument)aDocument).Range(MmRange.mmRangeAllTopics, true);
                // The range is indexed from 1, so i runs from 1 through Count inclusive.
                for (int i = 1; i <= myRange.Count; i++)
                {
                    Topic thisMap = (Topic)myRange[i];
                    // The conditions are evaluated in order, so BusinessTopic and the attributes
                    // are only read for topics that Commons.IsFileExplorerBusinessTopic accepts.
                    if (Commons.IsFileExplorerBusinessTopic(thisMap)
                         && thisMap.BusinessTopic.BusinessTypeUri == m_BTFolderUri
                         && thisMap.GetAttributes(Commons.FEBT_URI).GetAttributeValue("FEMapPart") == "Y")
                    {
                        m_WebDAVFolderBusinessType_Refresh(aDocument, thisMap);
                    }
                    Utility.Release(thisMap);
                }
                Utility.Release(aDocument);
                Utility.Release(myRange);



            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Reads element 0 of the event's extra data as a boolean, using the invariant culture. For
        /// example, extra data of {true, ...} gives true. pExtra must be an Array, or the cast
        /// throws.
        /// </summary>
        private bool HasTopicMoved(ref object pExtra)
        {
            Array arrData = (Array)pExtra;
            bool moved = Convert.ToBoolean(arrData.GetValue(0), System.Globalization.CultureInfo.InvariantCulture);
            if (moved)
            {
                return true;
            }
            return false;

        }

        /// <summary>
        /// Object-added event. When the extra data reports a move, nothing happens, so relocating a
        /// linked topic does not start a new insert. File or folder topics with FEMapPart "Y" go
        /// through HandleInsert. Afterwards, any file or folder topic that still exists is
        /// collapsed to level of detail 1, because HandleInsert may have deleted it.
        /// </summary>
        void m_objectAdded_Fire(int eventFlag, MmEventTime time, object pSource, ref object pExtra)
        {
            // thisMap is null when the source is not a Topic. The move check runs before the type
            // test.
            Topic thisMap = pSource as Topic;
            try
            {
                if (HasTopicMoved(ref pExtra))
                    return;
                if (pSource is Topic)
                {

                    string businesstopicuri = thisMap.BusinessTopic.BusinessTypeUri;
                    if (businesstopicuri == m_BTFileUri || businesstopicuri == m_BTFolderUri)
                    {
                        Cursor.Current = Cursors.WaitCursor;

                        if ((thisMap.GetAttributes(Commons.FEBT_URI).GetAttributeValue("FEMapPart")) == "Y")
                        {
                            HandleInsert(thisMap);
                        }
                        // IsValid is checked because the Cancel path and the empty-folder path in
                        // HandleInsert delete the topic.
                        if(thisMap.IsValid)
                            thisMap.SetLevelOfDetail(1);
                        Cursor.Current = Cursors.Default;
                    }
                }

            }
            catch (WebException exc)
            {
                if (exc.Message.IndexOf("404") != -1)
                {
                    MessageBox.Show(string.Format(Commons.GetResourceString("error405Hyperlink"), ((Topic)pSource).Hyperlink.Address),
                                        Commons.GetResourceString("errorNoHyperlinkCaption"), MessageBoxButtons.OK,
                                        MessageBoxIcon.Error);
                    if (thisMap.IsValid)
                        thisMap.Delete();
                }
                else
                {
                    MessageBox.Show(string.Format(Commons.GetResourceString("error405Hyperlink"), ((Topic)pSource).Hyperlink.Address),
                                        Commons.GetResourceString("errorNoHyperlinkCaption"), MessageBoxButtons.OK,
                                        MessageBoxIcon.Error);
                    if (thisMap.IsValid)
                        thisMap.Delete();
                }
            }
            catch (Exception exc)
            {
                Utility.HandleError(exc);
            }
            finally
            {
                Cursor.Current = Cursors.WaitCursor;
            }
        }
        /// <summary>
        /// When the parent topic has an HTTP hyperlink, the user is asked whether to use that
        /// folder. Yes inserts the parent's address into this topic, Cancel deletes the topic, and
        /// No falls through to the folder browser. A browser result equal to string.Empty strips
        /// the attributes and deletes the topic; any other path is stored and inserted.
        /// </summary>
        private void HandleInsert(Topic aTopic)
        {
            if ((aTopic.ParentTopic != null) && (IsHTTPHyperlink(aTopic.ParentTopic)))
            {

                DialogResult dr = MessageBox.Show(Commons.GetResourceString("selectFolder"), Commons.GetResourceString("fileExplorerCaption"),
                    MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                if (dr == DialogResult.Yes)
                {
                    InsertSharepointFileFolder(aTopic.ParentTopic.Hyperlink.Address,ref aTopic);
                    return;
                }
                else if (dr == DialogResult.Cancel)
                {
                    aTopic.Delete();
                    return;
                }
            }

            string path = string.Empty;
            path = GetFolder((IntPtr)m_app.hWnd, Commons.GetResourceString("fileDialogDescription"));

            if (path == string.Empty)
            {
                // The attributes are removed before Delete, so the topic no longer carries the
                // file explorer attributes at the moment it is deleted.
                DetachfromFileExplorer(aTopic);
                aTopic.Delete();
                return;
            }

            StartInsert(aTopic, path);
        }

        /// <summary>
        /// Shows a modal shell folder browser owned by the application window, rooted at a special
        /// folder, with the three handlers below attached. It returns the dialog's FullName, which
        /// HandleInsert treats as "nothing chosen" when it equals string.Empty.
        /// </summary>
        private string GetFolder(IntPtr handle, string filedialogtitle)
        {
            ShellBrowseForFolderDialog aShellBrowseForFolderDialog = new ShellBrowseForFolderDialog();
            aShellBrowseForFolderDialog.hwndOwner = handle;
            aShellBrowseForFolderDialog.Title = filedialogtitle;
            aShellBrowseForFolderDialog.OnInitialized +=
new ShellBrowseForFolderDialog.InitializedHandler(InitializedEvent);
            aShellBrowseForFolderDialog.OnSelChanged +=
                new ShellBrowseForFolderDialog.SelChangedHandler(SelChangedEvent);
            aShellBrowseForFolderDialog.OnValidateFailed +=
                new ShellBrowseForFolderDialog.ValidateFailedHandler(ValidateFailedEvent);

            aShellBrowseForFolderDialog.RootType = ShellBrowseForFolderDialog.RootTypeOptions.BySpecialFolder;
            aShellBrowseForFolderDialog.ShowDialog(0);
            return aShellBrowseForFolderDialog.FullName;
            
        }

        private void InitializedEvent(ShellBrowseForFolderDialog sender,
            ShellLibrary.ShellBrowseForFolderDialog.InitializedEventArgs args)
        {
            // Sets the text of the OK button once the dialog reports that it is initialized.
            sender.SetOkText(args.hwnd, "OK");
        }
        /// <summary>
        /// On each selection change, asks the desktop folder for the parsing name of the selected
        /// item. OK is disabled when that name is neither an existing directory nor contains
        /// "http". For example, an existing local directory passes, while a shell item with no
        /// directory path and no "http" fails. This handler never turns OK back on.
        /// </summary>
        private void SelChangedEvent(ShellLibrary.ShellBrowseForFolderDialog sender,
            ShellLibrary.ShellBrowseForFolderDialog.SelChangedEventArgs args)
        {
            string path;
            ShellLibrary.IShellFolder desktopfolder = ShellLibrary.ShellFunctions.GetDesktopFolder();
            ShellLibrary.ShellApi.STRRET aSTRRET;
            desktopfolder.GetDisplayNameOf(args.pidl, (uint)ShellApi.SHGNO.SHGDN_FORPARSING, out aSTRRET);

            ShellLibrary.ShellApi.StrRetToBSTR(ref aSTRRET, IntPtr.Zero, out path);
            // The "http" test is a case-sensitive substring search anywhere in the parsing name,
            // not a check of the scheme at the start.
            if ((!Directory.Exists(path))&&(path.IndexOf("http")==-1))
            {
                sender.EnableOk(args.hwnd, false);
            }
        }

        /// <summary>
        /// Shows the text the user typed along with a fixed English message, then returns 1 to the
        /// dialog.
        /// </summary>
        private int ValidateFailedEvent(ShellLibrary.ShellBrowseForFolderDialog sender,
            ShellLibrary.ShellBrowseForFolderDialog.ValidateFailedEventArgs args)
        {
            MessageBox.Show("You have written: " + args.invalidSel +
                "\nThis is not valid, please try again.");
            return 1;
        }



        /// <summary>
        /// Whether the path is a drive root does not change the call: both branches pass the same
        /// topic and path to StartInsert.
        /// </summary>
        private void PrepareInsert(Topic aTopic, string pPath)
        {
            if (!IsDriveSelected(pPath))
            {
                StartInsert(aTopic, pPath);
                return;
            }
            else
            {
                StartInsert(aTopic, pPath);
                return;
            }

        }

        /// <summary>
        /// Compares the path with each drive name by exact string equality, so "C:\" matches a
        /// drive but "C:" or "c:\" does not.
        /// </summary>
        private  bool IsDriveSelected(string pPath)
        {
            DriveInfo[] myDriveInfo = System.IO.DriveInfo.GetDrives();
            foreach (DriveInfo aDriveInfo in myDriveInfo)
            {
                if (aDriveInfo.Name == pPath)
                {
                    return true;
                }
            }
            return false;
        }


        /// <summary>
        /// Stores the path as an absolute hyperlink and makes the topic the selection.
        /// InsertWebDAVTopics works on the active selection's primary topic, so without Set a
        /// different topic could be populated.
        /// </summary>
        private void StartInsert(Topic aTopic, string pPath)
        {

            Utility.SetHyperlink(aTopic, pPath);
            aTopic.Hyperlink.Absolute = true;
            m_app.ActiveDocument.Selection.Set(aTopic);
            InsertWebDAVTopics(true,true);
        }

        #endregion Insert
        #region Refresh

        /// <summary>
        /// File refresh. Both the attribute check and the business-type check must pass before
        /// RefreshFile runs. Errors go to Utility.HandleError, and the default cursor is restored
        /// on every exit.
        /// </summary>
        private void m_WebDAVFileBusinessType_Refresh(Document pDocument, Topic pTopic)
        {

            try
            {
                Cursor.Current = Cursors.WaitCursor;

                if (!Commons.VerifyFileExplorerAttributes(pTopic))
                    return;
                Cursor.Current = Cursors.WaitCursor;
                if (!Commons.IsFileExplorerBusinessTopic(pTopic))
                    return;
                RefreshFile(pTopic);
            }
            catch (Exception exc)
            {
                Utility.HandleError(exc);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }


        /// <summary>
        /// Returns true only when the topic has a hyperlink that Commons.IsHTTPLink accepts.
        /// Central topics and other topics are tested the same way.
        /// </summary>
        private bool IsHTTPHyperlink(Topic pTopic)
        {
            if (pTopic.IsCentralTopic)
            {
                if (pTopic.HasHyperlink)
                {
                    if(Commons.IsHTTPLink(pTopic.Hyperlink.Address)==false)
                        return false;  
                    return true;
                }
                else
                {
                    return false;
                }
            }    
            else
            {
                if (pTopic.HasHyperlink)
                {
                    if (Commons.IsHTTPLink(pTopic.Hyperlink.Address) == false)
                        return false;
                    return true;
                }
                
                return false;
            }
                
        }

        /// <summary>
        /// The disk test runs before the HTTP test, so an address that exists on disk is never
        /// treated as HTTP. The disk branch and the invalid-address branch return at once. After an
        /// HTTP refresh, and also for a topic with no hyperlink, the topic is focused in map view
        /// and collapsed to level of detail 1.
        /// </summary>
        private void RefreshFile(Topic pTopic)
        {
            if (pTopic.HasHyperlink)
            {
                if (IsFileSystemHyperlink(pTopic.Hyperlink))
                {
                    // A relative address is resolved against My Maps, as IsFileSystemHyperlink does.
                    string hyperlink = pTopic.Hyperlink.Absolute ? pTopic.Hyperlink.Address : m_app[Commons.MMDIRECTORY_MYMAPS] + pTopic.Hyperlink.Address;
                    FileSystemFetch aFileSystemFetch = new FileSystemFetch(hyperlink, pTopic, m_BTFolderUri, m_BTFileUri);
                    aFileSystemFetch.SmartRefresh(hyperlink, pTopic);
                    return;
                }
                else if (Commons.IsHTTPLink(pTopic.Hyperlink.Address))
                {
                    // m_secondaryCache is null here unless an HTTP insert has already run in this
                    // session.
                    SharepointFetch aSharepointFetch = new SharepointFetch(pTopic.Hyperlink.Address, pTopic,
                              m_BTFolderUri, m_BTFileUri);
                    aSharepointFetch.FileSmartRefresh(pTopic,m_secondaryCache);
                }
                else
                {
                    // The format argument "\n\n" fills the placeholder in the resource text, so
                    // the message gets two line breaks there.
                    MessageBox.Show(string.Format(
                                    Commons.GetResourceString("errorInvalidfileHyperlink"), "\n\n"),
                                    Commons.GetResourceString("refreshCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }



            }

            if (m_app.ActiveDocument.ActiveViewMode == MmViewMode.mmViewModeMapView)
            {
                pTopic.Focus();
            }

            pTopic.SetLevelOfDetail(1);
        }


        /// <summary>
        /// Folder refresh, reached from the command handlers and from StartBackGroundRefresh.
        /// Unlike the insert handlers, a WebException only shows the address; the topic is kept.
        /// </summary>
        private void m_WebDAVFolderBusinessType_Refresh(Document pDocument, Topic pTopic)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                if (!Commons.VerifyFileExplorerAttributes(pTopic))
                    return;
                if (!Commons.IsFileExplorerBusinessTopic(pTopic))
                    return;
                RefreshFolder(pTopic);



            }
            catch (WebException exc)
            {
                if (exc.Message.IndexOf("404") != -1)
                {
                    MessageBox.Show(string.Format(Commons.GetResourceString("error405Hyperlink"), pTopic.Hyperlink.Address),
                                        Commons.GetResourceString("errorNoHyperlinkCaption"), MessageBoxButtons.OK,
                                        MessageBoxIcon.Error);
                }
                else
                {
                    MessageBox.Show(string.Format(Commons.GetResourceString("error405Hyperlink"), pTopic.Hyperlink.Address),
                                        Commons.GetResourceString("errorNoHyperlinkCaption"), MessageBoxButtons.OK,
                                        MessageBoxIcon.Error);
                }
            }

            catch (Exception exc)
            {
                Utility.HandleError(exc);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }

        }

        /// <summary>
        /// Sorts the hyperlink the same way as RefreshFile. A relative disk address is prefixed
        /// with the My Maps directory before it is used as both the fetch root and the refresh
        /// path. An HTTP folder is refreshed with the value 1 and the current secondary credential
        /// cache. A topic with no hyperlink only shows a message.
        /// </summary>
        private void RefreshFolder(Topic pTopic)
        {

            if (pTopic.HasHyperlink)
            {

                Hyperlink aHyperlink = pTopic.Hyperlink;
                if (IsFileSystemHyperlink(aHyperlink))
                {
                    if (aHyperlink.Absolute == true)
                    {
                        FileSystemFetch aFileSystemFetch = new FileSystemFetch(pTopic.Hyperlink.Address, pTopic,
                            m_BTFolderUri, m_BTFileUri);
                        aFileSystemFetch.SmartRefresh(pTopic.Hyperlink.Address, pTopic);
                    }
                    else
                    {
                        FileSystemFetch aFileSystemFetch = new FileSystemFetch(m_app[Commons.MMDIRECTORY_MYMAPS] + pTopic.Hyperlink.Address,
                                                                                pTopic, m_BTFolderUri, m_BTFileUri);
                        aFileSystemFetch.SmartRefresh(m_app[Commons.MMDIRECTORY_MYMAPS] + pTopic.Hyperlink.Address,
                                                        pTopic);
                    }
                }
                else if (Commons.IsHTTPLink(pTopic.Hyperlink.Address))
                {
                    SharepointFetch aSharepointFetch = new SharepointFetch(pTopic.Hyperlink.Address, pTopic,
                                   m_BTFolderUri, m_BTFileUri);

                    aSharepointFetch.FolderSmartRefresh(pTopic.Hyperlink.Address, pTopic, 1,m_secondaryCache);
                }
                else
                {
                    MessageBox.Show(string.Format(
                                    Commons.GetResourceString("errorInvalidfolderHyperlink"), "\n\n"),
                                     Commons.GetResourceString("refreshCaption"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }


            }
            else
            {
                MessageBox.Show(Commons.GetResourceString("errorMissingHyperlink"), Commons.GetResourceString("refreshCaption"),
                MessageBoxButtons.OK, MessageBoxIcon.None);
            }

        }


        /// <summary>
        /// Resolves a relative address against the My Maps directory and returns true when either a
        /// directory or a file exists at the result. An HTTP address matches neither on disk and
        /// gives false, so callers go on to the HTTP test. Any exception, such as one caused by
        /// characters that are not allowed in a path, also gives false.
        /// </summary>
        private bool IsFileSystemHyperlink(Hyperlink hyperlink)
        {



            try
            {
                string fullAddress;
                if (!hyperlink.Absolute)
                {
                    //Get the My Maps directory
                    fullAddress = m_app[Commons.MMDIRECTORY_MYMAPS] + hyperlink.Address;
                }
                else
                {
                    //Assume it is an absolute
                    fullAddress = hyperlink.Address;
                }

                bool directoryExists = System.IO.Directory.Exists(fullAddress);

                if (directoryExists)
                {
                    return true;
                }
                else
                {
                    directoryExists = System.IO.File.Exists(fullAddress);
                    if (directoryExists)
                    {
                        return true;

                    }

                }

                return false;
            }
            catch
            {
                return false;
            }

        }

        #endregion Refresh


        #region Methods
        /// <summary>
        /// Needs exactly one valid selected topic. It populates that topic from disk or HTTP
        /// depending on its hyperlink, and otherwise tells the user what is missing.
        /// </summary>
        private void InsertWebDAVTopics(bool Insertfiles,bool Insertfolders)
        {
            Selection aSelection = m_app.ActiveDocument.Selection;


            if (!VerifyTopic(aSelection))
                return;

            Topic selectedTopic = aSelection.PrimaryTopic;
            if (selectedTopic.HasHyperlink)
            {

                if (IsFileSystemHyperlink(selectedTopic.Hyperlink))
                {
                    InsertFileSystemTopics(ref aSelection, ref selectedTopic);
                }
                else if (Commons.IsHTTPLink(selectedTopic.Hyperlink.Address))
                {


                    InsertSharepointFileFolder(selectedTopic.Hyperlink.Address,ref selectedTopic);
                }
                else
                {
                    MessageBox.Show(string.Format(Commons.GetResourceString("error405Hyperlink"), selectedTopic.Hyperlink.Address),
                                         Commons.GetResourceString("errorNoHyperlinkCaption"), MessageBoxButtons.OK,
                                         MessageBoxIcon.Error);

                }

            }
            else
            {
                MessageBox.Show(Commons.GetResourceString("errorMissingHyperlink2")
                    , Commons.GetResourceString("fileExplorerCaption")
                    , MessageBoxButtons.OK, MessageBoxIcon.Information);

            }
        }


        /// <summary>
        /// Turns a relative hyperlink into a full path under My Maps before the folder is read;
        /// absolute addresses are used as they are.
        /// </summary>
        private void InsertFileSystemTopics(ref Selection selection, ref Topic selectedTopic)
        {

            string hyperlink;
            if (selectedTopic.Hyperlink.Absolute)
            {
                hyperlink = selectedTopic.Hyperlink.Address;
            }
            else
            {
                hyperlink = m_app[Commons.MMDIRECTORY_MYMAPS] + selectedTopic.Hyperlink.Address;
            }
            InsertFileSystemFileFolder(hyperlink,ref selectedTopic);


        }

        /// <summary>
        /// Marks the topic as a folder and stores the address before fetching. After Fetch, the
        /// fetcher's credential cache replaces m_secondaryCache and the folder address is recorded
        /// for later removal. The topic reference is released and the caller's variable is set to
        /// null through ref. Both catch blocks pass the exception on to the caller.
        /// </summary>
        private void InsertSharepointFileFolder(string pHyperlinkAddress, ref Topic selectedTopic)
        {
            try
            {
                selectedTopic.BusinessTopic.BusinessTypeUri = m_BTFolderUri;

                Utility.SetHyperlink(selectedTopic, pHyperlinkAddress);


                SharepointFetch aSharepointFetch = new
            SharepointFetch(pHyperlinkAddress, selectedTopic,
                                                     m_BTFolderUri, m_BTFileUri);
                aSharepointFetch.Fetch();
                m_secondaryCache = aSharepointFetch.CustomCredentialCache;
                m_CustomCredentialsCacheUriList.Add(Commons.GetFolderlinkfromHyperlink(pHyperlinkAddress));
                // IsValid is checked because the fetch may leave the topic removed.
                if (selectedTopic.IsValid)
                {
                    if (m_app.ActiveDocument.ActiveViewMode == MmViewMode.mmViewModeMapView)
                    {
                        selectedTopic.Focus();
                    }
                    // The data container is hidden and the topic collapsed, so only the first
                    // level of children shows after an insert.
                    selectedTopic.DataContainer.Visible=false;
                    selectedTopic.SetLevelOfDetail(1);
                }
                Utility.Release(selectedTopic);
                selectedTopic = null;

            }
            catch (WebException exc)
            {
                throw exc; 
            }
            catch (Exception exc)
            {
                throw exc;
            }
        }
        /// <summary>
        /// Disk version of the folder insert. It sets the business type and hyperlink, fetches,
        /// focuses and collapses the topic, then releases it and clears the caller's reference.
        /// Unlike the HTTP version, errors are handled here and are not passed to the caller.
        /// </summary>
        private void InsertFileSystemFileFolder(string hyperlink,ref Topic selectedTopic)
        {
            
            try
            {
                selectedTopic.BusinessTopic.BusinessTypeUri = m_BTFolderUri;
                Utility.SetHyperlink(selectedTopic, hyperlink);

                FileSystemFetch aFileSystemFetch = new FileSystemFetch(hyperlink, selectedTopic, m_BTFolderUri,
                                                      m_BTFileUri);
                aFileSystemFetch.Fetch();
                if (m_app.ActiveDocument.ActiveViewMode == MmViewMode.mmViewModeMapView)
                {
                    selectedTopic.Focus();
                }
                selectedTopic.SetLevelOfDetail(1);
                Utility.Release(selectedTopic);
                selectedTopic = null;

            }
            catch (Exception exc)
            {
                Utility.HandleError(exc);
            }
        }

        /// <summary>
        /// Accepts only a selection that is a single item, contains a topic, is not empty and is
        /// valid. Each check returns false on its own.
        /// </summary>
        private bool VerifyTopic(Selection selection)
        {
            if (selection.IsMultiple)
                return false;
            if (!(selection.HasTopic))
                return false;
            if (selection.IsEmpty)
                return false;
            if (!selection.IsValid)
                return false;
            return true;
        }
        /// <summary>
        /// Returns false when the primary topic is a callout, floating or summary topic, and true
        /// for any other topic.
        /// </summary>
        private bool Isregulartopic(Selection selection)
        {
            if (selection.PrimaryTopic.IsCalloutTopic)
                return false;
            if (selection.PrimaryTopic.IsFloatingTopic)
                return false;
            if (selection.PrimaryTopic.IsSummaryTopic)
                return false;
            return true;
        }
        #endregion

        private void MakeMapPartMutable()
        {
            // Setting FEMapPart to an empty string makes every later check for "Y" skip this
            // topic.
            m_basetopic.GetAttributes(Commons.FEBT_URI).SetAttributeValue("FEMapPart", "");

        }
        public void Dispose()
        {
            Dispose(true);
            // Finalization is suppressed once disposal has run.
            GC.SuppressFinalize(this);

        }

        /// <summary>
        /// Removes the Digest credentials for each recorded folder address from the secondary
        /// cache, and does nothing when no HTTP insert has set a cache. new Uri throws when an
        /// entry is not an absolute URI.
        /// </summary>
        private void DisposeCustomNetworkCredentials()
        {
            if (m_secondaryCache == null)
            {
                return;
            }
            foreach (string path in m_CustomCredentialsCacheUriList)
            {

                m_secondaryCache.Remove(new Uri(path), "Digest");
            }

        }
    }



}
