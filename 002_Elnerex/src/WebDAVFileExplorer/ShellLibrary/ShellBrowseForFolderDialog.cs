namespace Elnerex.WebDAVFileExplorer.ShellLibrary
{
    using System;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    /// <summary>
    /// The browse-for-folder dialog: a tree of folders, and an edit box where the user may also
    /// type a folder or an http address (as the shell dialog's network places allow). Selecting
    /// a folder raises OnSelChanged with the folder's item id; OK on a typed text that is neither
    /// an existing folder nor an http address raises OnValidateFailed. FullName is the chosen
    /// folder or address, empty when the dialog was cancelled.
    /// </summary>
    public class ShellBrowseForFolderDialog
    {
        /// <summary>
        /// BySpecialFolder is the only value, and ShowDialog does not read RootType.
        /// </summary>
        public enum RootTypeOptions { BySpecialFolder }

        public class InitializedEventArgs : EventArgs
        {
            public readonly IntPtr hwnd;
            public InitializedEventArgs(IntPtr hwnd) { this.hwnd = hwnd; }
        }

        public class SelChangedEventArgs : EventArgs
        {
            public readonly IntPtr hwnd;
            public readonly IntPtr pidl;
            public SelChangedEventArgs(IntPtr hwnd, IntPtr pidl) { this.hwnd = hwnd; this.pidl = pidl; }
        }

        public class ValidateFailedEventArgs : EventArgs
        {
            public readonly IntPtr hwnd;
            public readonly string invalidSel;
            public ValidateFailedEventArgs(IntPtr hwnd, string invalidSel) { this.hwnd = hwnd; this.invalidSel = invalidSel; }
        }

        public delegate void InitializedHandler(ShellBrowseForFolderDialog sender, InitializedEventArgs args);
        public delegate void SelChangedHandler(ShellBrowseForFolderDialog sender, SelChangedEventArgs args);
        /// <summary>
        /// A nonzero result keeps the dialog open; zero, or having no handler, closes it as
        /// cancelled.
        /// </summary>
        public delegate int ValidateFailedHandler(ShellBrowseForFolderDialog sender, ValidateFailedEventArgs args);

        public event InitializedHandler OnInitialized;
        public event SelChangedHandler OnSelChanged;
        public event ValidateFailedHandler OnValidateFailed;

        public IntPtr hwndOwner;
        public string Title = "";
        public RootTypeOptions RootType = RootTypeOptions.BySpecialFolder;
        /// <summary>
        /// Cleared at the start of each ShowDialog and set only by an accepted OK, so it is empty
        /// after a cancel.
        /// </summary>
        public string FullName = "";

        private Form m_form;
        private TreeView m_tree;
        private TextBox m_path;
        private Button m_ok;

        /// <summary>
        /// Shows the dialog modally over the hwndOwner window, when there is one; the flags are not used here.
        /// </summary>
        public DialogResult ShowDialog(int flags)
        {
            FullName = "";
            m_form = new Form();
            m_form.Text = "Browse For Folder";
            m_form.Size = new System.Drawing.Size(420, 480);
            m_form.StartPosition = FormStartPosition.CenterParent;
            Label title = new Label();
            title.Text = Title;
            title.Dock = DockStyle.Top;
            title.Height = 40;
            m_tree = new TreeView();
            m_tree.Dock = DockStyle.Fill;
            m_tree.HideSelection = false;
            m_path = new TextBox();
            m_path.Name = "path";
            m_path.Dock = DockStyle.Bottom;
            FlowLayoutPanel buttons = new FlowLayoutPanel();
            buttons.Dock = DockStyle.Bottom;
            buttons.FlowDirection = FlowDirection.RightToLeft;
            buttons.Height = 34;
            Button cancel = new Button();
            cancel.Text = "Cancel";
            cancel.DialogResult = DialogResult.Cancel;
            m_ok = new Button();
            m_ok.Text = "OK";
            // OK has no DialogResult of its own, so the form closes only when Ok_Click sets one;
            // Cancel closes through its DialogResult.
            m_ok.Click += new EventHandler(Ok_Click);
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(m_ok);
            // The fill-docked tree is added first, so the top and bottom controls added after it
            // claim their edges and the tree takes the rest. The buttons, added last, sit below
            // the path box.
            m_form.Controls.Add(m_tree);
            m_form.Controls.Add(title);
            m_form.Controls.Add(m_path);
            m_form.Controls.Add(buttons);
            // Enter runs Ok_Click and its validation; Escape cancels.
            m_form.AcceptButton = m_ok;
            m_form.CancelButton = cancel;

            string root = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            m_tree.Nodes.Add(FolderNode(root, root));
            string drive = Path.GetPathRoot(root);
            // With Personal at "D:\Docs", "D:\" is added as a second root. If Personal is itself a
            // drive root, it is not added twice.
            if (drive != root)
                m_tree.Nodes.Add(FolderNode(drive, drive));
            m_tree.BeforeExpand += new TreeViewCancelEventHandler(Tree_BeforeExpand);
            m_tree.AfterSelect += new TreeViewEventHandler(Tree_AfterSelect);
            // Load runs once the form's handle exists, so handlers get a valid window.
            m_form.Load += delegate
            {
                if (OnInitialized != null)
                    OnInitialized(this, new InitializedEventArgs(m_form.Handle));
            };

            // FromHandle returns null for a window that is not a .NET control, and the dialog then
            // shows without an owner.
            Control owner = hwndOwner == IntPtr.Zero ? null : Control.FromHandle(hwndOwner);
            using (m_form)
                return owner == null ? m_form.ShowDialog() : m_form.ShowDialog(owner);
        }

        /// <summary>
        /// The hwnd argument is ignored; only the OK button created by the latest ShowDialog
        /// changes.
        /// </summary>
        public void SetOkText(IntPtr hwnd, string text)
        {
            m_ok.Text = text;
        }

        public void EnableOk(IntPtr hwnd, bool enable)
        {
            m_ok.Enabled = enable;
        }

        private static TreeNode FolderNode(string path, string text)
        {
            TreeNode node = new TreeNode(text);
            node.Tag = path;
            // The blank child gives the node an expand button before its subfolders are read.
            node.Nodes.Add("");
            return node;
        }

        private void Tree_BeforeExpand(object sender, TreeViewCancelEventArgs e)
        {
            // Removes the placeholder or the earlier listing, so each expand lists the folder
            // afresh.
            e.Node.Nodes.Clear();
            try
            {
                // A folder that cannot be read is left with no children.
                foreach (DirectoryInfo info in new DirectoryInfo((string)e.Node.Tag).GetDirectories())
                    e.Node.Nodes.Add(FolderNode(info.FullName, info.Name));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The selection's item id is its path in task memory, freed once the handlers have run.
        /// </summary>
        private void Tree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            m_path.Text = (string)e.Node.Tag;
            m_ok.Enabled = true;
            // The item id is a copy of the path text, valid only while the handlers run.
            IntPtr pidl = Marshal.StringToCoTaskMemUni(m_path.Text);
            try
            {
                if (OnSelChanged != null)
                    OnSelChanged(this, new SelChangedEventArgs(m_form.Handle, pidl));
            }
            finally
            {
                Marshal.FreeCoTaskMem(pidl);
            }
        }

        private void Ok_Click(object sender, EventArgs e)
        {
            string path = m_path.Text.Trim();
            if (!Directory.Exists(path) && !path.StartsWith("http", StringComparison.OrdinalIgnoreCase))
            {
                if (OnValidateFailed != null && OnValidateFailed(this, new ValidateFailedEventArgs(m_form.Handle, path)) != 0)
                    return;
                // Setting DialogResult on the modal form closes it.
                m_form.DialogResult = DialogResult.Cancel;
                return;
            }
            FullName = path;
            m_form.DialogResult = DialogResult.OK;
        }
    }
}
