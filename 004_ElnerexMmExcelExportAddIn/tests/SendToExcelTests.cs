/*
 * Integration tests that run the export add-in inside an in-process host model. Each test gets a
 * fresh map (Central Topic with A holding A1 and A2, then B) saved in its own temp directory, a
 * cleared add-in registry key and an en-US UI culture, and Dispose undoes all three. The Export
 * helper runs the export command synchronously and reads the CSV back. Drive answers the ribbon
 * command's modal dialogs from a UI timer. Tests run one at a time because they share the registry
 * key, the thread's UI culture and the process's open forms.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Elnerex.MindManager.Host;
using Elnerex.MindManager.Interop;
using Elnerex.MmExcelExportAddIn;
using Microsoft.Win32;
using Xunit;
using Application = System.Windows.Forms.Application;
using Control = System.Windows.Forms.Control;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class SendToExcelTests : IDisposable
{
    /// <summary>
    /// Attribute namespace under which the add-in keeps its settings in the map; the tests read and
    /// write LayoutType and AddHeader there.
    /// </summary>
    const string MapSettings = "http://schemas.elnerex.com/MindManager/Mm9ExcelExport/2003";
    readonly ApplicationClass _app = new ApplicationClass();
    readonly DocumentClass _doc;
    readonly TopicClass _a, _a1, _a2, _b;
    /// <summary>
    /// A new directory for each test instance, so out.csv and A.csv never meet files from another
    /// test.
    /// </summary>
    readonly string _dir = Path.Combine(Path.GetTempPath(), "004-" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// Captured before the constructor changes the culture, so Dispose can put it back.
    /// </summary>
    readonly CultureInfo _culture = Thread.CurrentThread.CurrentUICulture;

    /// <summary>A map: Central Topic with A (A1, A2) and B.</summary>
    public SendToExcelTests()
    {
        _doc = (DocumentClass)_app.Documents.Add(true);
        var central = (TopicClass)_doc.CentralTopic;
        _a = (TopicClass)central.AddSubTopic("A");
        _a1 = (TopicClass)_a.AddSubTopic("A1");
        _a2 = (TopicClass)_a.AddSubTopic("A2");
        _b = (TopicClass)central.AddSubTopic("B");
        Directory.CreateDirectory(_dir);
        // With a trailing separator the path names the directory itself; the dialog test expects
        // A.csv to be written here.
        _doc.Path = _dir + Path.DirectorySeparatorChar;
        // Passing false means a missing key is not an error; every test starts from default
        // separator, code page and dialog state.
        Registry.CurrentUser.DeleteSubKeyTree(ExceExportAddInUtilities.GetAddInRegistryKey(), false);
        // The expected headers ("Level 1", "Priority"), the comma separator and code page 1252 all
        // depend on this culture.
        Thread.CurrentThread.CurrentUICulture = new CultureInfo("en-US");
    }

    public void Dispose()
    {
        Thread.CurrentThread.CurrentUICulture = _culture;
        Registry.CurrentUser.DeleteSubKeyTree(ExceExportAddInUtilities.GetAddInRegistryKey(), false);
        Directory.Delete(_dir, true);
    }

    [Fact]
    public void CommandStandsOnTheRibbonEnabledOnlyBehindTheExpiryCheckWithASelection()
    {
        var addIn = AddIns.Connect(_app, typeof(Connect).Assembly);
        // Single also checks that exactly one group has controls, namely the add-in's.
        var group = _app.RibbonTabs.Items.SelectMany(t => t.Items).Single(g => g.Controls.Items.Count > 0);
        var command = group.Controls.Items.Single().Command;
        Assert.Equal("SendToExcelCommand", command.Name);
        Assert.True(File.Exists(command.ImagePath) && File.Exists(command.LargeImagePath));
        _doc.Selected.Add(_a);

        // ProductExpired has not been cleared yet, so the command stays disabled even with a topic
        // selected.
        command.DoUpdateState(out bool enabled, out _);
        Assert.False(enabled);
        _app.ProductExpired = false;
        command.DoUpdateState(out enabled, out _);
        Assert.True(enabled);
        _doc.Selected.RemoveAll();
        command.DoUpdateState(out enabled, out _);
        Assert.False(enabled);

        AddIns.Disconnect(addIn);
        // Disconnecting must take the control back off the ribbon.
        Assert.Empty(group.Controls.Items);
    }

    [Fact]
    public void SendToExcelExportsTheSelectedBranchesThroughItsDialogs()
    {
        var addIn = AddIns.Connect(_app, typeof(Connect).Assembly);
        _app.ProductExpired = false;
        // Stored in the map beforehand, so the layout dialog should open with the table option
        // checked.
        _doc[MapSettings].SetAttributeValue("LayoutType", "TableLayout");
        _doc.Selected.Add(_a);
        _doc.Selected.Add(_a1);
        _doc.Selected.Add(_b);
        bool tableChecked = false, headerShown = false;
        string fileName = null;

        // Started before DoClick because DoClick blocks in modal dialogs, and the timer's ticks
        // run inside their message loops. The steps are: the save dialog, the layout form with its
        // header box unchecked after More shows it, and the progress dialog once it can be closed.
        Drive(
            f => { fileName = FileDialogName(f); if (fileName == null) return false; Click(f, "Save"); return true; },
            f =>
            {
                if (!(f is LayoutTypeSelectionForm)) return false;
                tableChecked = ((RadioButton)Find(f, "tableFormattingRadioButton")).Checked;
                Click(f, "moreButton");
                headerShown = Find(f, "headerCheckBox").Visible;
                ((CheckBox)Find(f, "headerCheckBox")).Checked = false;
                Click(f, "exportButton");
                return true;
            },
            f => { if (!(f is ProgressDialog) || !Find(f, "closeButton").Visible) return false; Click(f, "closeButton"); return true; });
        _app.AllCommands.Items.Single().DoClick();

        Assert.Equal("A.csv", fileName);
        Assert.True(tableChecked && headerShown);
        // Each row has 9 fields: 2 level columns and 7 task columns (no effort column, no custom
        // columns). That gives 8 commas, as in "A,A1" plus Commas(7). There is no header row
        // because the box was unchecked.
        Assert.Equal(new[] { "A,A1" + Commas(7), ",A2" + Commas(7), "B," + Commas(7) }, File.ReadAllLines(Path.Combine(_dir, "A.csv")));
        // Unchecking the header box in the dialog is written back to the map as the text "False".
        Assert.Equal("False", _doc[MapSettings].GetAttributeValue("AddHeader"));
        using (var key = Registry.CurrentUser.OpenSubKey(ExceExportAddInUtilities.GetAddInRegistryKey() + @"\Settings"))
        {
            // The layout form's state is expected as 1 in the add-in's Settings key after this
            // dialog sequence.
            Assert.Equal(1, key.GetValue("LayoutFormState"));
        }
        AddIns.Disconnect(addIn);
    }

    [Theory]
    [InlineData("OutlinedLayout", "Central Topic,,|,A,|,,A1|,,A2|,B,")]
    [InlineData("TableLayout", "Central Topic,A,A1|,,A2|,B,")]
    [InlineData("PivotLayout", "Central Topic,A,A1|Central Topic,A,A2|Central Topic,B,")]
    public void EachLayoutPutsTheMapInItsRowsAndColumns(string layout, string rows)
    {
        // A first constructor argument of false leaves out the task columns, so the three level
        // columns (Central Topic, A, A1) are the only fields.
        var settings = new ExcelExportAddInExportSettings(false, false) { LayoutType = (LayoutType)Enum.Parse(typeof(LayoutType), layout) };

        // With a null selection the whole map is exported from Central Topic. In the table layout
        // Central Topic, A and A1 share row 0, A2 gets row 1 and B gets row 2. Pivot repeats each
        // parent on every row it spans, and outlined gives each of the five topics its own row.
        Assert.Equal(new[] { "Level 1,Level 2,Level 3" }.Concat(rows.Split('|')), Export(settings, null));
    }

    [Theory]
    [InlineData(true)]
    [InlineData(false)]
    public void TaskAndCustomPropertyColumnsFollowTheHeaders(bool includeEffort)
    {
        var task = (TaskClass)_a1.Task;
        task.Priority = MmTaskPriority.mmTaskPriority1;
        task.Complete = 50;
        task.StartDate = new DateTime(2024, 1, 1);
        task.DueDate = new DateTime(2024, 1, 2);
        task.Resources = "Ann, Bob";
        task.EffortMinutes = 1200;
        ((TaskClass)_a2.Task).Milestone = true;
        _a1.Properties.Add("Cost", 5);
        _a2.Properties.Add("Owner", "Bob");
        _a2.Properties.Add("cost", 7);
        // Added with false, which the header check shows is not exported; only Cost and Owner
        // become columns.
        _b.Properties.Add("Hidden", "x", false);
        var settings = new ExcelExportAddInExportSettings(true, includeEffort) { LayoutType = LayoutType.OutlinedLayout, AddCustomProperties = true };

        // Outlined layout on A and B gives a header plus rows A, A1, A2 and B (five lines), over
        // two level columns.
        string[] lines = Export(settings, new List<Topic> { _a, _b });

        Assert.Equal("Level 1,Level 2,Priority,Progress,Start Date,Due Date,Duration (days),Resources,Milestone" + (includeEffort ? ",Effort (days)" : "") + ",Cost,Owner", lines[0]);
        // The resources text contains the comma separator, so it is quoted. The test expects 50
        // percent as 0.5000, 1200 effort minutes as 2.5, and width-padded numbers.
        Assert.Equal(",A1,1,0.5000,2024-01-01,2024-01-02,         2,\"Ann, Bob\",0" + (includeEffort ? ",       2.5" : "") + ",5,", lines[2]);
        // A2's "cost" lands in the Cost column, which shows the names are matched without regard
        // to case; A2 has no task data, so only Milestone and Effort are filled.
        Assert.Equal(",A2,,,,,,,1" + (includeEffort ? ",         0" : "") + ",7,Bob", lines[3]);
        Assert.Equal(5, lines.Length);
    }

    [Fact]
    public void SeparatorAndCodePageFollowTheRegistryAndTheUiCulture()
    {
        Assert.Equal(",", ExcelExportUtilities.GetFieldSeparator());
        Assert.Equal(1252, ExcelExportUtilities.GetCodePage());
        Thread.CurrentThread.CurrentUICulture = new CultureInfo("ja-JP");
        Assert.Equal(",", ExcelExportUtilities.GetFieldSeparator());
        Assert.Equal(932, ExcelExportUtilities.GetCodePage());
        Thread.CurrentThread.CurrentUICulture = new CultureInfo("fr-FR");
        Assert.Equal(";", ExcelExportUtilities.GetFieldSeparator());
        Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-DE");
        // Under de-DE the field gets quoted only because it contains the separator, which shows
        // that this culture also uses ";".
        _b.Text = "Café; Tee";

        string path = Path.Combine(_dir, "out.csv");
        // One selected leaf with no header and no task columns yields a single one-field line.
        Export(new ExcelExportAddInExportSettings(false, false) { AddHeader = false }, new List<Topic> { _b });
        // Checks the raw bytes, so both the 1252 encoding of the accented letter and the CRLF line
        // end are verified.
        Assert.Equal(Encoding.GetEncoding(1252).GetBytes("\"Café; Tee\"\r\n"), File.ReadAllBytes(path));

        using (var key = Registry.CurrentUser.CreateSubKey(ExceExportAddInUtilities.GetAddInRegistryKey()))
        {
            // A FieldSeparator value in the add-in key overrides the culture's separator.
            key.SetValue("FieldSeparator", "|");
        }
        Assert.Equal("|", ExcelExportUtilities.GetFieldSeparator());
    }

    [Fact]
    public void CancelStopsTheExportBeforeAnyFileIsWritten()
    {
        string path = Path.Combine(_dir, "out.csv");
        using (var command = new ExportToExcelCommand(_doc, null, new ExcelExportAddInExportSettings(true, false), path))
        using (var worker = new ExcelExportBackgroundWorker(command))
        {
            // Requested before Execute, so cancellation is already pending the first time the
            // export checks it.
            worker.CancelAsync();
            command.CountTopics();
            // Execute still reports success after a cancel; the missing file is what shows it
            // stopped.
            Assert.True(command.Execute());
        }
        Assert.False(File.Exists(path));
    }

    [Fact]
    public void SettingsAreKeptInTheMapLeavingLockedAndUnofferedOptionsAlone()
    {
        var written = new ExcelExportAddInExportSettings(true, false) { LayoutType = LayoutType.OutlinedLayout, AddHeader = false, IncludeFloatingTopics = false, AddCustomProperties = true };
        // FloatingTopics is passed as locked, so IncludeFloatingTopics=false is not stored and
        // reads back as the default true.
        Assert.True(written.WriteToMap(_doc, LockableOptions.FloatingTopics));

        var read = new ExcelExportAddInExportSettings(true, false);
        Assert.True(read.ReadFromMap(_doc, LockableOptions.None));
        Assert.Equal(LayoutType.OutlinedLayout, read.LayoutType);
        Assert.False(read.AddHeader);
        Assert.True(read.AddCustomProperties && read.IncludeFloatingTopics && read.AddTaskInfo);

        var withoutTaskInfo = new ExcelExportAddInExportSettings(false, false);
        // Constructed with false, this instance keeps AddTaskInfo false even though the map holds
        // true.
        withoutTaskInfo.ReadFromMap(_doc, LockableOptions.None);
        Assert.False(withoutTaskInfo.AddTaskInfo);
    }

    /// <summary>
    /// Runs an export to the fixed out.csv, counting topics before executing as every test here
    /// does, and returns its lines decoded as code page 1252.
    /// </summary>
    string[] Export(ExportSettings settings, List<Topic> selection)
    {
        string path = Path.Combine(_dir, "out.csv");
        using (var command = new ExportToExcelCommand(_doc, selection, settings, path))
        {
            command.CountTopics();
            Assert.True(command.Execute());
        }
        return File.ReadAllLines(path, Encoding.GetEncoding(1252));
    }

    static string Commas(int count) => new string(',', count);

    /// <summary>
    /// Searches all nested controls; Single fails unless exactly one control has the name.
    /// </summary>
    static Control Find(Form form, string name) => form.Controls.Find(name, true).Single();

    /// <summary>Clicks a button found by its name or text.</summary>
    static void Click(Form form, string name) => All(form).OfType<Button>().First(b => b.Name == name || b.Text == name).PerformClick();

    /// <summary>
    /// Flattens the control tree depth first, each control before its descendants.
    /// </summary>
    static IEnumerable<Control> All(Control control) => control.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));

    /// <summary>The file name the host's save dialog offers, or null if the form is not that dialog.</summary>
    static string FileDialogName(Form form) => form.GetType().Name == "DialogForm" ? All(form).OfType<ComboBox>().Select(c => c.Text).First(t => t.EndsWith(".csv")) : null;

    /// <summary>Hands each open form to the steps in turn, as a user would; after 30 s every form is closed so no dialog waits forever.</summary>
    static void Drive(params Func<Form, bool>[] steps)
    {
        // Index of the step still waiting for its form; steps are consumed strictly in order.
        int next = 0;
        DateTime end = DateTime.Now.AddSeconds(30);
        var timer = new System.Windows.Forms.Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            var forms = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray();
            // Once all steps are done or 30 s have passed, each tick closes every visible form.
            if (next == steps.Length || DateTime.Now > end)
            {
                foreach (var f in forms) f.Close();
                // The timer is disposed only on a tick that finds no visible form, so forms opened
                // by closing others are closed as well.
                if (forms.Length == 0) timer.Dispose();
                return;
            }
            // Any stops at the first form the step accepts, so one tick advances at most one step.
            if (forms.Any(f => steps[next](f))) next++;
        };
        timer.Start();
    }
}
