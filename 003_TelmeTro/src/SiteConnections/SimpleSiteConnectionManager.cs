/*
 * A WinForms user control that shows an SPSiteConnections collection in a two-column list view of
 * name and URL, with each row named and tagged by the connection's Key. The host sets
 * SiteConnections and then calls InitializeUI to fill the list. The Add, Edit and Delete buttons
 * open frmSimpleEditSiteConnection or ask for confirmation, then change both the collection and
 * the rows. The static PromptForNewSiteConnection and editSiteConnection can be used without the
 * control. Import loads an XML file through AppSiteConnections and refills the list, and Share
 * copies the stored connections file to a chosen path and clears user data in the copy.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using TelmeTro.Commands;
using TelmeTro.ErrorsAndReporting;
using Elnerex.MindManager.Interop;
using System.IO;
using DraraVan.Connectors;
using DraraVan.Utilities;

namespace TelmeTro.SiteConnections
{
	public class SimpleSiteConnectionManager : UserControl
	{
		/// <summary>
		/// Supplied by the host through SiteConnections; while it is null the list stays empty.
		/// </summary>
		private SPSiteConnections _siteConnections;


		public SimpleSiteConnectionManager()
		{
			InitializeComponent();
			// Must follow InitializeComponent, because it overwrites the captions of controls and
			// column headers created there.
			loadResources();
		}

		private void loadResources()
		{
			this.btnEditSiteConnection.Text = Res.SiteConnections_Edit;
			this.listView1.Columns[0].Text = Res.SiteConnections_HeaderName;
			this.listView1.Columns[1].Text = Res.SiteConnections_HeaderUrl;
			this.btnAddSiteConnection.Text = Res.SiteConnections_Add;
			this.btnRemoveSiteConnection.Text = Res.SiteConnections_Delete;
		}


		public SPSiteConnections SiteConnections
		{
			get { return _siteConnections; }
			set { _siteConnections = value; }
		}

		/// <summary>
		/// Exceptions while filling the list are reported through ErrorHandling and do not
		/// propagate.
		/// </summary>
		public void InitializeUI()
		{
			Logging.EnteringMethod();

			try
			{
				populateConnectionList();
			}
			catch (Exception ex)
			{
				ErrorHandling.HandleException(ex, Utils.StringFormat(Res.ErrMsg_Initialization, Res.General_SiteConnections), true);
			}
			finally
			{
				Logging.ExitingMethod();
			}
		}

		/// <summary>
		/// Returns the dialog's connection only on OK; it returns null on cancel or on any
		/// exception.
		/// </summary>
		public static SPSiteConnection PromptForNewSiteConnection(SPSiteConnections siteConnections, String defaultName, String defaultURL)
		{
			Logging.EnteringMethod();
			SPSiteConnection newSiteConnection = null;
			frmSimpleEditSiteConnection f = null;

			try
			{

				Logging.Log("Instantiating frmEditSiteConnection");
				f = new frmSimpleEditSiteConnection(defaultName, defaultURL);
				f.SiteConnections = siteConnections;
				DialogResult result = f.ShowDialog();
				if (result == DialogResult.OK)
				{
					Logging.Log("frmEditSiteConnection result was 'OK' ");
					newSiteConnection = f.SiteConnection;
				}

			}
			catch (System.Exception ex)
			{
				ErrorHandling.HandleException(ex, Utils.StringFormat(Res.ErrMsg_CreatingSC, ex.Message), true);
			}
			finally
			{
				f = null;
				Logging.ExitingMethod();
			}
			return newSiteConnection;
		}

		/// <summary>
		/// The dialog edits the connection in place, so the same object is returned whatever the
		/// dialog result.
		/// </summary>
		public static SPSiteConnection editSiteConnection(SPSiteConnections siteConnections, SPSiteConnection aSiteConnection)
		{
			Logging.EnteringMethod();

			frmSimpleEditSiteConnection f = null;

			try
			{
				f = new frmSimpleEditSiteConnection();
				f.SiteConnection = aSiteConnection;
				f.SiteConnections = siteConnections;
				DialogResult result = f.ShowDialog();

				if (result == DialogResult.OK)
				{
					Logging.Log("frmEditSiteConnection result was 'OK' ");

				}
				
				// does modifying the connection in-place
				Logging.Log("Returning the new site connection.");
			}
			catch (System.Exception ex)
			{
				ErrorHandling.HandleException(ex, Utils.StringFormat(Res.ErrMsg_CreatingSC, ex.Message), true);
			}
			finally
			{
				f = null;
				Logging.ExitingMethod();
			}
			return aSiteConnection;
		}


		public void Import()
		{
			importSiteConnections();
		}

		public void Share()
		{
			shareSiteConnections();
		}



		/// <summary>
		/// Rebuilds every row from the collection; because the list view sorts ascending, rows end
		/// up ordered by display name.
		/// </summary>
		private void populateConnectionList()
		{
			listView1.Items.Clear();
			if (_siteConnections != null)
			{
				foreach (SPSiteConnection aSC in _siteConnections.Items)
				{
					addSiteConnectionToList(aSC, listView1.Items.Count);
				}
			}

			updateButtonStates();
		}

		/// <summary>
		/// Adds a site connection to the listview at the specified index. Nothing is persisted.
		/// </summary>
		private void addSiteConnectionToList(SPSiteConnection siteConnection, int index)
		{
			Logging.EnteringMethod();

			try
			{
				// The key becomes the item's Name, which lets getListViewItem find the row with
				// Items[key].
				ListViewItem lvi = listView1.Items.Insert(index, siteConnection.Key, siteConnection.DisplayName, 0);
				lvi.SubItems.Add(siteConnection.SiteUrl);
				lvi.Tag = siteConnection.Key;
			}
			finally
			{
				Logging.ExitingMethod();
			}
		}

		/// <summary>
		/// When silent, no confirmation is asked. The connection leaves the collection first, then
		/// its row is removed if one exists.
		/// </summary>
		private void removeSiteConnection(String siteConnectionKey, Boolean silent)
		{
			DialogResult result = DialogResult.Yes;

			if (!silent)
			{
				result = MessageBox.Show(Res.Msg_RemoveSC, Utils.GetAppName(), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation);
			}
			if (result == DialogResult.Yes)
			{
				//Remove from the list and from the register
                this._siteConnections.Remove(siteConnectionKey);
				ListViewItem item = getListViewItem(siteConnectionKey);
				if (item != null)
				{
					removeListViewItem(item);
				}
			}
		}

		private ListViewItem getListViewItem(string key)
		{
			// Items[key] yields null when no row has that name.
			ListViewItem item = listView1.Items[key];
			return item;
		}

		/// <summary>
		/// Confirmation is asked once for the whole selection; each selected row is then removed
		/// silently through the key in its Tag.
		/// </summary>
		private void removeSelectedSiteConnection(Boolean silent)
		{
			ListViewItem ownerItem = Utils.GetSelectedListViewItem(listView1);
			if (ownerItem == null)
			{
				UIMessaging.ShowMsg(Res.Msg_SelectSC, "", Utils.GetAppName(), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}

			DialogResult result = DialogResult.Yes;
			if (!silent)
			{
				result = MessageBox.Show(Res.Msg_RemoveSC, Utils.GetAppName(), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation);
			}
			if (result == DialogResult.Yes)
			{
				foreach (ListViewItem item in listView1.Items)
				{
					if (item.Selected)
					{
						removeSiteConnection(item.Tag.ToString(), true);
					}
				}
			}
		}

		private void editSelectedSiteConnection()
		{
			ListViewItem item = Utils.GetSelectedListViewItem(listView1);
			if (item == null)
			{
				UIMessaging.ShowMsg(Res.Msg_SelectSC, "", Utils.GetAppName(), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			editSiteConnection(item.Tag.ToString());
		}

        /// <summary>
        /// After the dialog, the old row is replaced by a new one inserted at its former index, so
        /// edited name and URL values are shown.
        /// </summary>
        private void editSiteConnection(string siteConnectionKey)
        {
            SPSiteConnection updateSC = null;
            if (_siteConnections.ContainsSiteConnectionKey(siteConnectionKey))
            {
                SPSiteConnection sc = _siteConnections.GetSiteConnection(siteConnectionKey);
                updateSC = editSiteConnection(_siteConnections, sc);

                //Update the list
                ListViewItem lvi = getListViewItem(siteConnectionKey);
                int index = lvi.Index;
                //Structure lvi with new site connection info
                if (lvi != null)
                {
                    removeListViewItem(lvi);
                }
                addSiteConnectionToList(updateSC, index);
            }
        }

		private void removeListViewItem(ListViewItem lvi)
		{
			lvi.Remove();
		}

		private void updateButtonStates()
		{
			// Edit and Delete are enabled only while at least one row is selected.
			this.btnEditSiteConnection.Enabled = (this.listView1.SelectedItems.Count > 0);
			this.btnRemoveSiteConnection.Enabled = (this.listView1.SelectedItems.Count > 0);
		}

		private void importSiteConnections()
		{
			try
			{
				Boolean completeSuccess = false;
				openFileDialog1.Title = Res.SCImportDialog_Caption;
				openFileDialog1.CheckFileExists = true;
				openFileDialog1.CheckPathExists = true;
				openFileDialog1.Filter = Res.SCFileDialogFilter + " (*.xml)|*.xml";
				openFileDialog1.DefaultExt = "xml";
				openFileDialog1.FileName = "";

				DialogResult result = openFileDialog1.ShowDialog();
				if (result != DialogResult.Cancel)
				{
					// completeSuccess stays false on cancel or when the import is not a full
					// success, and then the list is not refreshed.
					completeSuccess = AppSiteConnections.ImportSiteConnections(openFileDialog1.FileName);
				}
				if (completeSuccess)
				{
					populateConnectionList();
				}
			}
			catch (Exception ex)
			{
				string errMsg = Utils.StringFormat(Res.ErrMsg_ImportingSCs, ex.Message);
				Logging.LogError(errMsg);
				UIMessaging.ShowErrorMsg(errMsg);
			}
		}

		private void shareSiteConnections()
		{
			try
			{
				// Nothing is exported when there is no collection or it is empty; a message is
				// shown instead.
				if ((_siteConnections == null) || (_siteConnections.Items.Count == 0))
				{
					UIMessaging.ShowMsg(Res.Msg_NoSiteConnectionsToShare, this);
					return;
				}

				this.saveFileDialog1.Title = Res.SCExportDialog_Caption;
				this.saveFileDialog1.AddExtension = true;
				this.saveFileDialog1.Filter = Res.SCFileDialogFilter + " (*.xml)|*.xml";
				this.saveFileDialog1.FilterIndex = 0;
				this.saveFileDialog1.DefaultExt = "xml";
				this.saveFileDialog1.FileName = "SiteConnections.xml";
				// Defaults to SiteConnections.xml on the user's desktop.
				this.saveFileDialog1.InitialDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop);
				this.saveFileDialog1.OverwritePrompt = true;
				this.saveFileDialog1.ValidateNames = true;
				DialogResult result = this.saveFileDialog1.ShowDialog();

				if (result != DialogResult.Cancel)
				{
					// Copies the stored connections file, not the in-memory collection; user data
					// is then cleared in the copy only if the copy exists.
					Utils.CopyFile(MMUtils.GetSiteConnectionsFilePath(), this.saveFileDialog1.FileName);
					if (File.Exists(this.saveFileDialog1.FileName))
					{
						SPSiteConnections.ClearUserData(this.saveFileDialog1.FileName);
					}
				}
			}
			catch (Exception ex)
			{
				String errMsg = Utils.StringFormat(Res.ErrMsg_SharingSCs, ex.Message);
				Logging.LogError(errMsg);
				UIMessaging.ShowErrorMsg(errMsg);
			}

		}

		private void ClearConnectionData(string fileName)
		{
		}

		private void btnAddSiteConnection_Click(object sender, EventArgs e)
		{
			// Empty defaults open the dialog with blank name and URL.
			SPSiteConnection newSiteConnection = PromptForNewSiteConnection(_siteConnections, "", "");
			if (newSiteConnection != null)
			{
				// The new connection joins the collection first, then gets a row.
				_siteConnections.AddSiteConnection(newSiteConnection);
				addSiteConnectionToList(newSiteConnection, listView1.Items.Count);
			}
		}

		private void btnRemoveSiteConnection_Click(object sender, EventArgs e)
		{
			removeSelectedSiteConnection(false);
		}

		private void btnImportSiteConnections_Click(object sender, EventArgs e)
		{
			importSiteConnections();
		}

		private void btnShareSiteConnections_Click(object sender, EventArgs e)
		{
			shareSiteConnections();
		}

		private void btnEditSiteConnection_Click(object sender, EventArgs e)
		{
			editSelectedSiteConnection();
		}

		private void listView1_SelectedIndexChanged(object sender, EventArgs e)
		{
			updateButtonStates();
		}




#region VisualDesign
		private System.ComponentModel.IContainer components;
		private ListView listView1;
		private ColumnHeader columnHeader1;
		private ColumnHeader columnHeader2;
		private Button btnAddSiteConnection;
		private Button btnRemoveSiteConnection;
		private Button btnEditSiteConnection;
		private OpenFileDialog openFileDialog1;
		private SaveFileDialog saveFileDialog1;
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			// Disposes the designer container's components only on an explicit dispose, then
			// defers to the base control.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}


		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.listView1 = new System.Windows.Forms.ListView();
            this.columnHeader1 = (System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader());
            this.columnHeader2 = (System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader());
            this.btnAddSiteConnection = new System.Windows.Forms.Button();
            this.btnRemoveSiteConnection = new System.Windows.Forms.Button();
            this.btnEditSiteConnection = new System.Windows.Forms.Button();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.SuspendLayout();
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Display Name[]";
            this.columnHeader1.Width = 129;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Site URL[]";
            this.columnHeader2.Width = 256;
            // 
            // listView1
            // 
            this.listView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            this.listView1.FullRowSelect = true;
            this.listView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.listView1.Location = new System.Drawing.Point(2, 0);
            this.listView1.Name = "listView1";
            this.listView1.Size = new System.Drawing.Size(301, 80);
            this.listView1.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.listView1.TabIndex = 1;
            this.listView1.UseCompatibleStateImageBehavior = false;
            this.listView1.View = System.Windows.Forms.View.Details;
            this.listView1.SelectedIndexChanged += new System.EventHandler(this.listView1_SelectedIndexChanged);
            // 
            // btnAddSiteConnection
            // 
            this.btnAddSiteConnection.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAddSiteConnection.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAddSiteConnection.Location = new System.Drawing.Point(307, 1);
            this.btnAddSiteConnection.Name = "btnAddSiteConnection";
            this.btnAddSiteConnection.Size = new System.Drawing.Size(88, 22);
            this.btnAddSiteConnection.TabIndex = 2;
            this.btnAddSiteConnection.Text = "&Add...[]";
            this.btnAddSiteConnection.UseVisualStyleBackColor = true;
            this.btnAddSiteConnection.Click += new System.EventHandler(this.btnAddSiteConnection_Click);
            // 
            // btnRemoveSiteConnection
            // 
            this.btnRemoveSiteConnection.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRemoveSiteConnection.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnRemoveSiteConnection.Location = new System.Drawing.Point(307, 59);
            this.btnRemoveSiteConnection.Name = "btnRemoveSiteConnection";
            this.btnRemoveSiteConnection.Size = new System.Drawing.Size(88, 22);
            this.btnRemoveSiteConnection.TabIndex = 4;
            this.btnRemoveSiteConnection.Text = "&Delete[]";
            this.btnRemoveSiteConnection.UseVisualStyleBackColor = true;
            this.btnRemoveSiteConnection.Click += new System.EventHandler(this.btnRemoveSiteConnection_Click);
            // 
            // btnEditSiteConnection
            // 
            this.btnEditSiteConnection.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEditSiteConnection.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnEditSiteConnection.Location = new System.Drawing.Point(307, 30);
            this.btnEditSiteConnection.Name = "btnEditSiteConnection";
            this.btnEditSiteConnection.Size = new System.Drawing.Size(88, 22);
            this.btnEditSiteConnection.TabIndex = 3;
            this.btnEditSiteConnection.Text = "&Edit ...[]";
            this.btnEditSiteConnection.UseVisualStyleBackColor = true;
            this.btnEditSiteConnection.Click += new System.EventHandler(this.btnEditSiteConnection_Click);
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // SimpleSiteConnectionManager
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.btnEditSiteConnection);
            this.Controls.Add(this.btnRemoveSiteConnection);
            this.Controls.Add(this.btnAddSiteConnection);
            this.Controls.Add(this.listView1);
            this.Name = "SimpleSiteConnectionManager";
            this.Size = new System.Drawing.Size(398, 91);
            this.ResumeLayout(false);

		}
		#endregion
#endregion
	}
}
