/*
 * Builds, in code, a fixed-size dialog for choosing a site connection and then one list from that
 * site. Choosing a site clears the list box and starts a background retrieval. Its finished event
 * fills the box with the lists whose type is allowed. OK is enabled only while a list is selected.
 * At most one retrieval is held at a time: starting another, finishing, or closing the form
 * cancels it and disposes it. Callers read SelectedSiteConnection and SelectedList after the
 * dialog returns.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DraraVan.Connectors;
using TelmeTro.Commands;
using TelmeTro.ErrorsAndReporting;
using TelmeTro.SiteConnections;

namespace TelmeTro.UI_Components
{
    /// <summary>
    /// The dialog of SPItem.DialogCreate: a site connection, then one of the site's lists of the
    /// allowed types, read in the background as the site is chosen.
    /// </summary>
    public class frmSPItemCreate : Form
    {
        private readonly SPSiteConnections _siteConnections;
        private readonly List<List.ListTypes> _allowedListTypes;
        private readonly ComboBox cboSiteConnections = new ComboBox();
        private readonly ListBox lstLists = new ListBox();
        private readonly Button btnOK = new Button();
        private readonly Button btnCancel = new Button();
        /// <summary>
        /// The current background retrieval, or null when none is held; events from a retriever
        /// that has been replaced are told apart by comparing the sender with this field.
        /// </summary>
        private SPListsRetriever _listsRetriever;

        public frmSPItemCreate(SPSiteConnections siteConnections, string siteUrl, List<List.ListTypes> allowedListTypes, bool sendTopics)
        {
            _siteConnections = siteConnections;
            _allowedListTypes = allowedListTypes;

            Text = sendTopics ? Res.SendToSPRibbon_SendBtnTitle : Res.Cmd_NewSPItem_Title;
            Font = Utils.GetDefaultDialogFont();
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(360, 300);

            Label lblSite = new Label { Text = Res.SPListViewBrowser_ChooseSite, Location = new Point(10, 10), AutoSize = true };
            cboSiteConnections.SetBounds(10, 30, 340, 24);
            cboSiteConnections.DropDownStyle = ComboBoxStyle.DropDownList;
            Label lblList = new Label { Text = Res.SPListViewBrowser_Prompt, Location = new Point(10, 62), AutoSize = true };
            lstLists.SetBounds(10, 82, 340, 170);
            lstLists.DisplayMember = "DisplayName";
            btnOK.Text = Res.Wiz_Finish;
            btnOK.SetBounds(190, 264, 75, 25);
            btnOK.DialogResult = DialogResult.OK;
            btnOK.Enabled = false;
            btnCancel.Text = Res.Wiz_Cancel;
            btnCancel.SetBounds(275, 264, 75, 25);
            btnCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { lblSite, cboSiteConnections, lblList, lstLists, btnOK, btnCancel });

            // Preselects the connection whose SiteUrl equals siteUrl; since SelectedItem is set on
            // each match, the last matching connection wins.
            foreach (SPSiteConnection connection in siteConnections.Items)
            {
                cboSiteConnections.Items.Add(connection);
                if (siteUrl != null && connection.SiteUrl == siteUrl)
                    cboSiteConnections.SelectedItem = connection;
            }
            // The handlers are attached only after the preselection loop, so setting SelectedItem
            // inside the loop starts no read. The branch below then starts exactly one read: if
            // nothing matched, SelectedIndex = 0 fires the handler, otherwise readLists is called
            // directly. With no connections, no read runs and OK stays disabled.
            cboSiteConnections.SelectedIndexChanged += delegate { readLists(); };
            lstLists.SelectedIndexChanged += delegate { btnOK.Enabled = lstLists.SelectedItem != null; };
            if (cboSiteConnections.SelectedItem == null && cboSiteConnections.Items.Count > 0)
                cboSiteConnections.SelectedIndex = 0;
            else if (cboSiteConnections.SelectedItem != null)
                readLists();
        }

        public SPSiteConnection SelectedSiteConnection
        {
            get { return cboSiteConnections.SelectedItem as SPSiteConnection; }
        }

        public List SelectedList
        {
            get { return lstLists.SelectedItem as List; }
        }

        /// <summary>
        /// Reads the chosen site's lists; a retrieval still running for another site is cancelled.
        /// </summary>
        private void readLists()
        {
            // The box is cleared before the new retrieval, so lists of the previously chosen site
            // are not left on show under the new one.
            lstLists.Items.Clear();
            disposeRetriever();
            SPSiteConnection connection = SelectedSiteConnection;
            if (connection == null)
                return;
            try
            {
                _listsRetriever = new SPListsRetriever(SPUtils.GetGALVOMEXSite(GALVOMEXLogReporter.SubReporter, connection.SiteUrl));
                _listsRetriever.ExecutionFinished += new ExecutionFinishedEventHandler(listsRetriever_ExecutionFinished);
                // Execute returning false means the retrieval did not start, so the retriever is
                // dropped at once and the box stays empty.
                if (!_listsRetriever.Execute(true))
                    disposeRetriever();
            }
            catch (Exception ex)
            {
                UIMessaging.ShowErrorMsg(Res.ErrMsg_ReadingSPLists + "  " + ex.Message);
                disposeRetriever();
            }
        }

        private void listsRetriever_ExecutionFinished(object sender)
        {
            // A finished event from a retriever that is no longer current is ignored; only the
            // current one fills the box.
            if (sender != _listsRetriever)
                return;
            if (_listsRetriever.Success)
            {
                foreach (List list in _listsRetriever.Site.Lists)
                {
                    // A null or empty type list lets every list through; otherwise a list is added
                    // only when its type from SPUtils.GetListType is in the allowed list.
                    if (_allowedListTypes == null || _allowedListTypes.Count == 0 || _allowedListTypes.Contains(SPUtils.GetListType(list)))
                        lstLists.Items.Add(list);
                }
            }
            else if (!_listsRetriever.Cancelled)
            {
                // This error is shown only for a failure; a retrieval cancelled by a site change
                // or by closing the form fails silently.
                UIMessaging.ShowErrorMsg(Res.ErrMsg_ReadingSPLists);
            }
            disposeRetriever();
        }

        private void disposeRetriever()
        {
            if (_listsRetriever != null)
            {
                // Cancel is called only while the retrieval is still executing. The field is then
                // set to null, so later calls do nothing.
                if (_listsRetriever.IsExecuting)
                    _listsRetriever.Cancel(true);
                _listsRetriever.Dispose();
                _listsRetriever = null;
            }
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // Closing the form cancels and disposes any running retrieval, so none outlives the
            // dialog.
            disposeRetriever();
            base.OnFormClosed(e);
        }
    }
}
