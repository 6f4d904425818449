// Stand-in for the host's commands, ribbon, task panes and document events: what add-ins register, kept for the runner window.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public class CommandsClass : Commands
    {
        public readonly List<CommandClass> Items = new List<CommandClass>();

        public Command Add(string progId, string commandName)
        {
            var command = new CommandClass { ProgId = progId, Name = commandName };
            Items.Add(command);
            return command;
        }
    }

    public partial class CommandClass : Command
    {
        public string ProgId, Name;
        public string Caption { get; set; }
        public string ImagePath { get; set; }
        public string LargeImagePath { get; set; }
        public string ToolTip { get; set; }
        public bool VisibleInDynamicMenu { get; set; } = true;
        public bool VisibleInRibbon { get; set; } = true;
        public void SetDynamicMenu(MmDynamicMenu newMenu, bool isMutable = false) { }

        public event ICommandEvents_ClickEventHandler Click;
        public event ICommandEvents_UpdateStateEventHandler UpdateState;
        public event ICommandEvents_UpdateCommandEventHandler UpdateCommand;
        public event ICommandEvents_ExecuteEventHandler Execute;

        /// <summary>What the user's click does: the command's Click and Execute handlers run.</summary>
        public void DoClick()
        {
            Click?.Invoke();
            Execute?.Invoke();
        }

        /// <summary>Asks the add-in for the enabled and checked state, as the host does before it draws the command.</summary>
        public void DoUpdateState(out bool enabled, out bool isChecked)
        {
            enabled = true;
            isChecked = false;
            UpdateCommand?.Invoke();
            // The host is the caller of a COM event: a handler that fails leaves the state as it is.
            try { UpdateState?.Invoke(ref enabled, ref isChecked); } catch (Exception) { }
        }
    }

    public class RibbonClass : Ribbon, RibbonTabs
    {
        public readonly List<RibbonTabClass> Items = new string[] { "Home", "Insert", "Format", "Review", "Advanced", "View", "Tools" }
            .Select(n => new RibbonTabClass { Name = n }).ToList();

        public RibbonTabs Tabs => this;
        public ribbonTab this[int index] => Items[index - 1];
        public ribbonTab FindRibbonTab(MmRibbonTab tab) => Items[(int)tab - 1];
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class RibbonTabClass : ribbonTab, RibbonGroups
    {
        public string Name;
        public readonly List<RibbonGroupClass> Items = new List<RibbonGroupClass>();

        public RibbonGroups Groups => this;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();

        public RibbonGroup Add(int index, string caption, string uri, string imagePath)
        {
            var group = new RibbonGroupClass { Caption = caption, Uri = uri, Tab = this };
            Items.Insert(Math.Max(0, Math.Min(index - 1, Items.Count)), group);
            return group;
        }

        /// <summary>The host's own groups are there from the start: a group asked for by its URI is made when first asked.</summary>
        public RibbonGroup FindRibbonGroupByUri(string uri) => Items.FirstOrDefault(g => g.Uri == uri) ?? (RibbonGroup)Add(Items.Count + 1, uri.Substring(uri.LastIndexOf('/') + 1), uri, "");
    }

    public partial class RibbonGroupClass : RibbonGroup
    {
        public string Caption, Uri;
        public readonly ControlsClass Controls = new ControlsClass();
        public Controls GroupControls => Controls;
    }

    public class ControlsClass : Controls
    {
        public readonly List<ControlClass> Items = new List<ControlClass>();

        public Control this[int index] => Items[index - 1];
        public IEnumerator GetEnumerator() => Items.ToArray().GetEnumerator();

        /// <summary>The 1-based index of the control whose command name or caption's first line is the name, else 0.</summary>
        public int FindByName(string name) => Items.FindIndex(c => c.Command != null && (c.Command.Name == name || c.Caption == name)) + 1;

        public Control AddButton(Command pCommand, int index = 0) => Insert(new ControlClass(this, (CommandClass)pCommand), index);
        public Control AddTwoPartButton(Command pCommand, int index = 0) => Insert(new ControlClass(this, (CommandClass)pCommand) { TwoPart = true }, index);
        public void AddSeparator(int index = 0) => Insert(new ControlClass(this, null), index);
        public Control AddLabel(string Text, int index = 0) => Insert(new ControlClass(this, null) { Label = Text }, index);

        /// <summary>Index 0 appends; otherwise the control goes to that 1-based place.</summary>
        ControlClass Insert(ControlClass control, int index)
        {
            Items.Insert(index <= 0 || index > Items.Count ? Items.Count : index - 1, control);
            return control;
        }
    }

    public class ControlClass : Control
    {
        readonly ControlsClass _owner;
        public readonly CommandClass Command;
        public readonly ControlsClass SubControls = new ControlsClass();
        public bool TwoPart;
        public string Label;

        public ControlClass(ControlsClass owner, CommandClass command) { _owner = owner; Command = command; }

        public string Caption => Command?.Caption?.Split('\n')[0] ?? Label;
        public Controls Controls => SubControls;
        public void Delete() => _owner.Items.Remove(this);
    }

    public class TaskPanesClass : TaskPanes
    {
        public readonly List<TaskPaneClass> Items = new List<TaskPaneClass>();

        /// <summary>Raised when the panes change, so the runner window shows them.</summary>
        public event EventHandler Changed;

        public TaskPane Add(int id, string imagePath, string caption, string toolTip)
        {
            var pane = new TaskPaneClass(this) { Id = id, Caption = caption, ToolTip = toolTip };
            Items.Add(pane);
            OnChanged();
            return pane;
        }

        internal void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);
    }

    public class TaskPaneClass : TaskPane
    {
        readonly TaskPanesClass _owner;
        bool _visible, _activated;
        public int Id;
        public string Caption, ToolTip;

        public TaskPaneClass(TaskPanesClass owner) { _owner = owner; }

        /// <summary>The add-in's form: the pane's id is its window handle.</summary>
        public System.Windows.Forms.Control Form => System.Windows.Forms.Control.FromHandle(new IntPtr(Id));
        public bool IsValid => _owner.Items.Contains(this);
        public bool IsActivated => _activated && _visible;
        public bool TabVisible { get; set; }
        public int Width { get; set; } = 250;
        public bool Visible { get => _visible; set { _visible = value; _owner.OnChanged(); } }

        public void Activate()
        {
            foreach (var pane in _owner.Items) pane._activated = pane == this;
            Visible = true;
        }

        public void Delete()
        {
            _owner.Items.Remove(this);
            _owner.OnChanged();
        }
    }

    public class EventsClass : Events
    {
        readonly List<EventClass> _items = new List<EventClass>();

        public Event AddDocumentEvent(int eventFlags, bool before, bool after, Document pDocument)
        {
            var e = new EventClass { Flags = eventFlags, Before = before, After = after, Document = pDocument };
            _items.Add(e);
            return e;
        }

        /// <summary>BeforeObjectDeleted is raised before the change, every other flag after it.</summary>
        internal void Fire(int flag, Document document, object source)
        {
            var time = flag == (int)MmDocumentEventFlags.mmEventFlagBeforeObjectDeleted ? MmEventTime.mmEventTimeBefore : MmEventTime.mmEventTimeAfter;
            foreach (var e in _items.ToArray())
                if ((e.Flags & flag) != 0 && (e.Document == null || e.Document == document) && (time == MmEventTime.mmEventTimeBefore ? e.Before : e.After))
                    e.Raise(flag, time, source);
        }
    }

    public class EventClass : Event
    {
        public int Flags;
        public bool Before, After;
        public Document Document;
        public event IEventEvents_FireEventHandler Fire;

        /// <summary>An add-in's error in its handler is reported and goes no further, as across the host's COM boundary: the change that raised the event goes on.</summary>
        internal void Raise(int flag, MmEventTime time, object source)
        {
            object extra = flag == (int)MmDocumentEventFlags.mmEventFlagObjectAdded ? new object[] { false } : null;
            try { Fire?.Invoke(flag, time, source, ref extra); }
            catch (Exception ex) { Console.Error.WriteLine("Event " + flag + ": " + ex.Message); }
        }
    }
}
