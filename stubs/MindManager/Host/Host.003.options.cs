// Stand-in for the host: the option panes that add-ins put in the host's Options dialog, and the
// dialog itself: a tab a pane, InitializeData before it shows, Submit when the user confirms; and the
// notifications window, which shows an add-in's message without stopping it.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public partial class ApplicationClass
    {
        public readonly OptionPanesClass OptionPaneList = new OptionPanesClass();
        public readonly NotificationsDialogClass Notifications = new NotificationsDialogClass();
    }

    public class OptionPanesClass : OptionPanes
    {
        public readonly List<OptionPaneClass> Items = new List<OptionPaneClass>();

        public OptionPane Add(int id, string caption)
        {
            var pane = new OptionPaneClass(this) { Caption = caption, Form = System.Windows.Forms.Control.FromHandle(new IntPtr(id)) };
            Items.Add(pane);
            return pane;
        }

        /// <summary>The Options dialog: every pane loads its data, shows on its tab, and submits on OK.</summary>
        public DialogResult ShowDialog(IWin32Window owner)
        {
            using (var dialog = new Form { Text = "Options", StartPosition = FormStartPosition.CenterParent, FormBorderStyle = FormBorderStyle.FixedDialog })
            {
                var tabs = new TabControl { Dock = DockStyle.Fill };
                var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 34 };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
                buttons.Controls.AddRange(new System.Windows.Forms.Control[] { cancel, ok });
                dialog.Controls.Add(tabs);
                dialog.Controls.Add(buttons);
                dialog.AcceptButton = ok;
                dialog.CancelButton = cancel;
                var panes = Items.FindAll(p => p.Form != null);
                // Each pane keeps the size its add-in gave it; the dialog is as large as the largest.
                var size = new Size(300, 200);
                foreach (var pane in panes) size = new Size(Math.Max(size.Width, pane.Form.Width), Math.Max(size.Height, pane.Form.Height));
                dialog.ClientSize = new Size(size.Width + 8, size.Height + 26 + buttons.Height);
                foreach (var pane in panes)
                {
                    pane.DoInitializeData();
                    var page = new TabPage(pane.Caption);
                    if (pane.Form is Form f) { f.TopLevel = false; f.FormBorderStyle = FormBorderStyle.None; }
                    pane.Form.Location = Point.Empty;
                    page.Controls.Add(pane.Form);
                    pane.Form.Show();
                    tabs.TabPages.Add(page);
                }
                // A modal dialog disables the other forms of the program; the panes on it are its own.
                dialog.Shown += (s, e) => panes.ForEach(p => p.Form.Enabled = true);
                DialogResult result = dialog.ShowDialog(owner);
                // The panes belong to their add-ins: they leave the dialog before it is disposed.
                foreach (var pane in panes) pane.Form.Parent = null;
                if (result == DialogResult.OK) panes.ForEach(p => p.DoSubmit());
                return result;
            }
        }
    }

    public class OptionPaneClass : OptionPane
    {
        readonly OptionPanesClass _owner;
        public string Caption;

        /// <summary>The add-in's form, found by the window handle it gave as the pane's id.</summary>
        public System.Windows.Forms.Control Form;

        public OptionPaneClass(OptionPanesClass owner) { _owner = owner; }

        public event IOptionPaneEvents_SubmitEventHandler Submit;
        public event IOptionPaneEvents_InitializeDataEventHandler InitializeData;

        public bool IsValid => _owner.Items.Contains(this);
        public void Delete() => _owner.Items.Remove(this);
        public void DoInitializeData() => InitializeData?.Invoke(this);
        public void DoSubmit() => Submit?.Invoke(this);
    }

    public class NotificationsDialogClass : NotificationsDialog
    {
        /// <summary>The messages shown, oldest first.</summary>
        public readonly List<string> Shown = new List<string>();

        /// <summary>A modeless window on the host's thread; a click closes it.</summary>
        public void ShowNotification(string pTitle = "", string pMessage = "", MmNotificationsDialogOptions dialogOptions = MmNotificationsDialogOptions.mmNotificationsDialogOptionsDefault)
        {
            lock (Shown) Shown.Add(pMessage);
            var forms = System.Windows.Forms.Application.OpenForms;
            var host = forms.Count > 0 ? forms[0] : null;
            if (host == null) return;
            host.BeginInvoke((Action)(() =>
            {
                var window = new Form { Text = pTitle, Size = new Size(360, 120), FormBorderStyle = FormBorderStyle.FixedToolWindow, ShowInTaskbar = false };
                var text = new Label { Dock = DockStyle.Fill, Text = pMessage };
                text.Click += (s, e) => window.Close();
                window.Controls.Add(text);
                window.Show(host);
            }));
        }
    }
}
