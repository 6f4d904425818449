// Stand-in for the host's window: the ribbon's controls as buttons, the active map as an editable tree, task panes beside it.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    /// <summary>
    /// The host draws its own ribbon, a graphical map and docked task panes; this stub uses
    /// WinForms controls in their place: a flowing ToolStrip for the ribbon, a TreeView with one
    /// node per topic for the map and a TabControl for the panes.
    /// </summary>
    public class HostWindow : Form
    {
        readonly ApplicationClass _app;
        readonly ToolStrip _ribbon = new ToolStrip { Dock = DockStyle.Top, LayoutStyle = ToolStripLayoutStyle.Flow };
        readonly ToolStrip _mapBar = new ToolStrip { Dock = DockStyle.Top };
        readonly TreeView _tree = new TreeView { Dock = DockStyle.Fill, LabelEdit = true, HideSelection = false };
        readonly TabControl _panes = new TabControl { Dock = DockStyle.Right, Width = 300, Visible = false };
        readonly ToolStripComboBox _maps = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        /// <summary>
        /// Command states are polled on this 500 ms timer rather than when the application goes
        /// idle, so a change can take up to half a second to show on the buttons.
        /// </summary>
        readonly Timer _timer = new Timer { Interval = 500 };
        bool _updating;

        public HostWindow(ApplicationClass app)
        {
            _app = app;
            Text = "Mind map host";
            Size = new Size(1000, 700);
            _mapBar.Items.Add("New map", null, (s, e) => _app.Documents.Add(true));
            _mapBar.Items.Add(_maps);
            _maps.ComboBox.DisplayMember = "Name";
            _maps.SelectedIndexChanged += (s, e) => { if (!_updating) _app.Activate((DocumentClass)_maps.SelectedItem); };
            _mapBar.Items.Add("Add subtopic", null, (s, e) => (SelectedTopic ?? (TopicClass)_app.ActiveDocument?.CentralTopic)?.AddSubTopic("New topic"));
            _mapBar.Items.Add("Rename", null, (s, e) => _tree.SelectedNode?.BeginEdit());
            _mapBar.Items.Add("Delete", null, (s, e) => SelectedTopic?.Delete());
            _mapBar.Items.Add("Refresh", null, (s, e) => SelectedTopic?.Refresh());
            _mapBar.Items.Add("Edit", null, (s, e) => SelectedTopic?.EditBusinessTopic());
            Controls.Add(_tree);
            Controls.Add(new Splitter { Dock = DockStyle.Right });
            Controls.Add(_panes);
            Controls.Add(_mapBar);
            Controls.Add(_ribbon);
            _tree.AfterLabelEdit += (s, e) => { if (e.Label != null) ((TopicClass)e.Node.Tag).Text = e.Label; };
            _tree.AfterSelect += (s, e) => SelectInMap();
            _app.Changed += (s, e) => ShowMap();
            _app.Panes.Changed += (s, e) => ShowPanes();
            _mapBar.Items.Add("Options", null, (s, e) => _app.OptionPaneList.ShowDialog(this));
            _timer.Tick += (s, e) => UpdateCommands(_ribbon.Items);
            _timer.Start();
        }

        TopicClass SelectedTopic => _tree.SelectedNode?.Tag as TopicClass;

        /// <summary>Shows the controls that the add-ins put on the ribbon, tab by tab and group by group.</summary>
        public void ShowRibbon()
        {
            _ribbon.Items.Clear();
            foreach (var tab in _app.RibbonTabs.Items)
                foreach (var group in tab.Items.Where(g => g.Controls.Items.Count > 0))
                {
                    _ribbon.Items.Add(new ToolStripLabel(tab.Name + " / " + group.Caption + ":"));
                    foreach (var control in group.Controls.Items) _ribbon.Items.Add(Item(control));
                    _ribbon.Items.Add(new ToolStripSeparator());
                }
            UpdateCommands(_ribbon.Items);
        }

        ToolStripItem Item(ControlClass control)
        {
            if (control.Command == null) return control.Label == null ? (ToolStripItem)new ToolStripSeparator() : new ToolStripLabel(control.Label);
            ToolStripItem item;
            if (control.SubControls.Items.Count > 0 || control.TwoPart)
            {
                var split = new ToolStripSplitButton();
                split.ButtonClick += (s, e) => { control.Command.DoUpdateState(out bool enabled, out bool _); if (enabled) RunCommand(control.Command); };
                foreach (var sub in control.SubControls.Items) split.DropDownItems.Add(Item(sub));
                item = split;
            }
            else
            {
                item = new ToolStripButton();
                item.Click += (s, e) => RunCommand(control.Command);
            }
            item.Text = control.Caption;
            item.ToolTipText = control.Command.ToolTip;
            item.Tag = control.Command;
            return item;
        }

        /// <summary>An add-in's error in its click handler comes back to the host, which reports it and goes on.</summary>
        static void RunCommand(CommandClass command)
        {
            try { command.DoClick(); }
            catch (Exception ex) { MessageBox.Show(ex.Message, command.Caption); }
        }

        /// <summary>Asks every command for its state, as the host does while it is idle.</summary>
        void UpdateCommands(ToolStripItemCollection items)
        {
            foreach (ToolStripItem item in items)
            {
                if (item.Tag is CommandClass command)
                {
                    command.DoUpdateState(out bool enabled, out bool isChecked);
                    item.Text = command.Caption?.Split('\n')[0];
                    // A command left out of dynamic menus is not shown in a drop-down, nor one left out of the ribbon on it.
                    item.Available = item.OwnerItem != null ? command.VisibleInDynamicMenu : command.VisibleInRibbon;
                    // A two-part button's drop-down stays open to its own commands while its top part is disabled.
                    item.Enabled = enabled || item is ToolStripSplitButton;
                    if (item is ToolStripSplitButton) item.ForeColor = enabled ? SystemColors.ControlText : SystemColors.GrayText;
                    if (item is ToolStripButton button) button.Checked = isChecked;
                    if (item is ToolStripMenuItem menuItem) menuItem.Checked = isChecked;
                }
                if (item is ToolStripDropDownItem dropDown) UpdateCommands(dropDown.DropDownItems);
            }
        }

        void ShowMap()
        {
            if (_updating) return;
            _updating = true;
            var document = (DocumentClass)_app.ActiveDocument;
            _tree.BeginUpdate();
            _tree.Nodes.Clear();
            _maps.Items.Clear();
            foreach (var map in _app.Documents) _maps.Items.Add(map);
            _maps.SelectedItem = document;
            if (document != null)
            {
                Text = "Mind map host - " + document.Name;
                _tree.Nodes.Add(Node((TopicClass)document.CentralTopic, document));
                foreach (var topic in document.Floating) _tree.Nodes.Add(Node(topic, document));
                _tree.ExpandAll();
            }
            _tree.EndUpdate();
            _updating = false;
        }

        TreeNode Node(TopicClass topic, DocumentClass document)
        {
            var node = new TreeNode(topic.Text) { Tag = topic };
            foreach (var child in topic.Children) node.Nodes.Add(Node(child, document));
            if (topic.IsSelected) _tree.SelectedNode = node;
            return node;
        }

        void SelectInMap()
        {
            if (_updating || SelectedTopic == null) return;
            _updating = true;
            var selection = ((DocumentClass)_app.ActiveDocument).Selected;
            selection.RemoveAll();
            selection.Add(SelectedTopic);
            _updating = false;
        }

        /// <summary>Each visible task pane shows its add-in's form on a tab of its own.</summary>
        void ShowPanes()
        {
            foreach (var pane in _app.Panes.Items)
            {
                var page = _panes.TabPages.Cast<TabPage>().FirstOrDefault(p => p.Tag == pane);
                if (page == null && pane.Form is System.Windows.Forms.Control form)
                {
                    page = new TabPage(pane.Caption) { Tag = pane };
                    if (form is Form f) { f.TopLevel = false; f.FormBorderStyle = FormBorderStyle.None; }
                    form.Dock = DockStyle.Fill;
                    page.Controls.Add(form);
                    form.Show();
                    _panes.TabPages.Add(page);
                }
                if (page != null && pane.IsActivated) { _panes.SelectedTab = page; _panes.Width = pane.Width; }
            }
            foreach (var page in _panes.TabPages.Cast<TabPage>().Where(p => !((TaskPaneClass)p.Tag).IsValid).ToList()) _panes.TabPages.Remove(page);
            _panes.Visible = _app.Panes.Items.Any(p => p.Visible);
        }
    }
}
