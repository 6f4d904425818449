// Stand-in for the host: the option panes that add-ins put in the host's Options dialog, and the
// dialog itself: a tab a pane, InitializeData before it shows, Submit when the user confirms.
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
    }

    public class OptionPanesClass : OptionPanes
    {
        public readonly List<OptionPaneClass> Items = new List<OptionPaneClass>();

        public OptionPane Add(int id, string caption)
        {
            var pane = new OptionPaneClass(this) { Id = id, Caption = caption };
            Items.Add(pane);
            return pane;
        }

        /// <summary>The Options dialog: every pane loads its data, shows on its tab, and submits on OK.</summary>
        public DialogResult ShowDialog(IWin32Window owner)
        {
            using (var dialog = new Form { Text = "Options", Size = new Size(560, 560), StartPosition = FormStartPosition.CenterParent })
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
                foreach (var pane in panes)
                {
                    pane.DoInitializeData();
                    var page = new TabPage(pane.Caption);
                    if (pane.Form is Form f) { f.TopLevel = false; f.FormBorderStyle = FormBorderStyle.None; }
                    pane.Form.Dock = DockStyle.Fill;
                    page.Controls.Add(pane.Form);
                    pane.Form.Show();
                    tabs.TabPages.Add(page);
                }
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
        public int Id;
        public string Caption;

        public OptionPaneClass(OptionPanesClass owner) { _owner = owner; }

        public event IOptionPaneEvents_SubmitEventHandler Submit;
        public event IOptionPaneEvents_InitializeDataEventHandler InitializeData;

        /// <summary>The add-in's form: the pane's id is its window handle.</summary>
        public System.Windows.Forms.Control Form => System.Windows.Forms.Control.FromHandle(new IntPtr(Id));
        public bool IsValid => _owner.Items.Contains(this);
        public void Delete() => _owner.Items.Remove(this);
        public void DoInitializeData() => InitializeData?.Invoke(this);
        public void DoSubmit() => Submit?.Invoke(this);
    }
}
