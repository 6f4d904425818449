using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Elnerex.MindManager.Host;
using Elnerex.MindManager.Interop;
using SharePointStub;
using TelmeTro;
using TelmeTro.MMHelpers;
using TelmeTro.SharePointItems;
using TelmeTro.SiteConnections;
using Xunit;
using Xunit.Abstractions;
using Application = System.Windows.Forms.Application;
using Control = System.Windows.Forms.Control;
using static StartTests;

// StartTests' last dialog driver closes every form for 30 s after its test: the item tests run first.
[assembly: TestCollectionOrderer("ItemTestsFirst", "TelmeTro.Tests")]

public class ItemTestsFirst : ITestCollectionOrderer
{
    /// <summary>
    /// Sort keys are 0 for a collection whose name contains "ItemTests", 2 for "StartTests" and 1
    /// for all others, so for collections A, ItemTests and StartTests the order is ItemTests, A,
    /// StartTests.
    /// </summary>
    public IEnumerable<ITestCollection> OrderTestCollections(IEnumerable<ITestCollection> collections) =>
        collections.OrderBy(c => c.DisplayName.Contains("ItemTests") ? 0 : c.DisplayName.Contains("StartTests") ? 2 : 1);
}

/// <summary>Items, write-back, dashboards, options and the activity window of TelmeTro against the SharePoint stand-in (port 18514).</summary>
public class ItemTests : IDisposable
{
    /// <summary>
    /// Its port must match the one the constructor passes to _server.Start.
    /// </summary>
    const string SiteUrl = "http://127.0.0.1:18514/sites/x";
    readonly ApplicationClass _app = new ApplicationClass(MmEdition.mmEdition17Enterprise);
    readonly Control _hostWindow = new Control();
    readonly SharePointServer _server = new SharePointServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed14.xml"));
    /// <summary>
    /// Reassigned when a test disconnects and reconnects the add-in, so Dispose disconnects the
    /// current connection.
    /// </summary>
    Extensibility.IDTExtensibility2 _addIn;

    /// <summary>A map in an Enterprise host with the add-in connected behind the licence check, and a site connection to the stand-in.</summary>
    public ItemTests()
    {
        // Installs a Windows Forms synchronization context on the test thread, so work posted to
        // the current context goes through this thread's message queue.
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        // CreateControl makes the window handle exist before the host is given it as its window.
        _hostWindow.CreateControl();
        _app.hWnd = _hostWindow.Handle.ToInt32();
        // Opens a map, so ActiveDocument is set for the tests.
        _app.Documents.Add(true);
        _server.Start(18514);
        _addIn = ConnectBehindLicence(_app);
        // Adds the connection the dialogs show as their first site, which is what ChooseSite and
        // PickList check.
        AppSiteConnections.UIAddConnection("Project X", SiteUrl);
    }

    /// <summary>
    /// Teardown runs in reverse of setup.
    /// </summary>
    public void Dispose()
    {
        // Drivers are disposed first so no timer tick closes forms or runs steps while the add-in
        // is being disconnected.
        Drivers.ForEach(t => t.Dispose());
        Drivers.Clear();
        // The open forms are copied into an array first because closing a form removes it from
        // Application.OpenForms during the loop.
        foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) f.Close();
        AddIns.Disconnect(_addIn);
        _server.Stop();
        _hostWindow.Dispose();
    }

    [Fact]
    public void SendToSharePointMakesItemsOfThePickedListAndLinksTheTopics()
    {
        var map = (DocumentClass)_app.ActiveDocument;
        // Both topics are selected, so the single send makes one item per topic.
        var topics = new[] { map.CentralTopic.AddSubTopic("Buy paint"), map.CentralTopic.AddSubTopic("Call Bo") };
        foreach (var t in topics) map.Selected.Add(t);
        // Queued before Run because Run opens the list dialog modally.
        PickList("Notes");
        Run("Send to SharePoint");

        // The wait ends only when the second item exists and both topics carry an item URL.
        Pump(() => Items("Notes").Contains("Call Bo") && topics.All(t => MMTopic.GetSPItemURL(t) != ""), 15000);
        Assert.Contains("ows_Title=\"Buy paint\"", Items("Notes"));
        Assert.All(topics, t => Assert.True(MMTopic.GetSPItemURL(t) != ""));

        map.Selected.RemoveAll();
        map.Selected.Add(topics[1]);
        // With only the second topic selected, the edit-link command's tooltip should name that
        // topic's item; the expected ID is 2.
        var editLink = _app.AllCommands.Items.Single(c => c.Name == "SPGotoEditLink");
        editLink.DoUpdateState(out _, out _);
        Assert.Contains(SiteUrl + "/Lists/Notes/EditForm.aspx?ID=2", editLink.ToolTip);
    }

    [Fact]
    public void NewItemReadsTheListsOfTheTopicsListOrOfTheListPickedAndWithoutTheBrowserAddInSaysSo()
    {
        var map = (DocumentClass)_app.ActiveDocument;
        var linked = map.CentralTopic.AddSubTopic("Buy paint");
        PickList("Notes");
        SPItem.DialogCreate(_app, AppSiteConnections.Connections, null, new List<DraraVan.Connectors.List.ListTypes> { DraraVan.Connectors.List.ListTypes.Generic }, null, false, new List<Topic> { linked });
        Pump(() => MMTopic.GetSPItemURL(linked) != "", 15000);

        // The host has no embedded-browser add-in: the create form can't open, and the code says so (its message).
        var shown = new List<string>();
        Func<Form, bool> message = f =>
        {
            // For a MessageBoxForm the private msgbox_text field is read by reflection to get the
            // text shown; any other form is recorded by its type name.
            shown.Add(f.GetType().Name == "MessageBoxForm" ? f.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(f).ToString().Trim() : f.GetType().Name);
            f.Close();
            return true;
        };
        // Three steps in order: a message, then the list dialog, then a message; each is used
        // once.
        Drive(message, f =>
        {
            var lists = All(f).OfType<ListBox>().FirstOrDefault();
            if (lists == null || lists.Items.Count == 0) return false;
            // The list names are recorded before picking, so they show up in shown between the two
            // messages.
            shown.AddRange(lists.Items.Cast<DraraVan.Connectors.List>().Select(l => l.DisplayName));
            lists.SelectedItem = lists.Items.Cast<DraraVan.Connectors.List>().Single(l => l.DisplayName == "Notes");
            Click(f, "Finish");
            return true;
        }, message);
        map.Selected.Add(linked);
        Run("New SharePoint Item");
        // The first command only gets as far as the first step, the error message.
        Pump(() => shown.Count > 0, 10000);
        Assert.Equal(new[] { "Error reading the SharePoint lists." }, shown);

        // A topic with no SharePoint context: the user picks the list.
        map.Selected.RemoveAll();
        map.Selected.Add(map.CentralTopic);
        Run("New SharePoint Folder");
        // Waits for four entries: the first message, two list names and the second message.
        Pump(() => shown.Count > 3, 10000);
        Assert.Equal(new[] { "Error reading the SharePoint lists.", "Tasks", "Notes", "Error reading the SharePoint lists." }, shown);
    }

    [Fact]
    public void AnEditedLinkedTaskTopicIsWrittenBackField()
    {
        var map = (DocumentClass)_app.ActiveDocument;
        var topic = map.CentralTopic.AddSubTopic("Paint");
        PickList("Tasks");
        SPItem.DialogCreate(_app, AppSiteConnections.Connections, null, new List<DraraVan.Connectors.List.ListTypes> { DraraVan.Connectors.List.ListTypes.Tasks }, null, false, new List<Topic> { topic });
        Pump(() => MMTopic.GetSPItemURL(topic) != "", 15000);
        // The created row is cut out by splitting on "<z:row"; it must not yet have a due date, so
        // the due-date edit below is a real change.
        Assert.DoesNotContain("ows_DueDate", Items("Tasks").Split(new[] { "<z:row" }, StringSplitOptions.None).Single(r => r.Contains("ows_Title=\"Paint\"")));

        // Edited as a user edits, one field at a time: each edit is written before the next.
        string item = "";
        // Each pair is an edit and text its row must contain once written back.
        var edits = new (Action edit, string written)[]
        {
            (() => topic.Task.Priority = MmTaskPriority.mmTaskPriority1, "ows_Priority=\"(1) High\""),
            (() => topic.Task.Complete = 50, "ows_PercentComplete=\"0.5"),
            (() => topic.Task.StartDate = new DateTime(2024, 5, 6), "ows_StartDate=\"2024-05-06"),
            (() => topic.Task.DueDate = new DateTime(2024, 5, 10), "ows_DueDate=\"2024-05-10"),
            (() => topic.Task.Resources = "Bo Berg", "ows_AssignedTo=\"2;#Bo Berg\""),
            (() => { topic.Notes.Text = "Two coats"; topic.Text = "Paint the hall"; }, "ows_Body=\"Two coats"),
        };
        foreach (var (edit, written) in edits)
        {
            edit();
            // The row is found by the prefix ows_Title="Paint because the last edit renames the
            // topic to "Paint the hall"; item keeps the last row read.
            Pump(() => (item = Items("Tasks").Split(new[] { "<z:row" }, StringSplitOptions.None).Single(r => r.Contains("ows_Title=\"Paint"))).Contains(written), 15000);
        }
        Assert.Contains("Paint the hall", item);
        // Checks every earlier edit survives the later ones in the final row.
        Assert.All(edits, e => Assert.Contains(e.written, item));

        // A date edited alone is written too: the host tells of a task info change.
        topic.Task.DueDate = new DateTime(2024, 5, 17);
        Pump(() => Items("Tasks").Contains("ows_DueDate=\"2024-05-17"), 15000);
        Assert.Contains("ows_DueDate=\"2024-05-17", Items("Tasks"));
    }

    [Fact]
    public void NewDashboardGetsItsFourPartsFromTheSitesChosen()
    {
        int maps = _app.Documents.Count;
        ChooseSite();
        Run("New Dashboard");
        // The count is over subtopics at all depths: four parts, each with one leaf, give 4.
        Pump(() => _app.Documents.Count > maps && ((DocumentClass)_app.ActiveDocument).CentralTopic.AllSubTopics.Cast<Topic>().Count(t => t.Text == "No Matches" || t.Text == "Write the plan") == 4, 10000);
        var map = (DocumentClass)_app.ActiveDocument;
        Assert.Equal(maps + 1, _app.Documents.Count);
        var parts = map.CentralTopic.get_SubTopics().Cast<Topic>().ToList();
        Assert.Equal(new[] { "My Tasks", "This Week", "My Issues", "This Month" }, parts.Select(p => p.Text));
        // Ann, the stand-in's user, has one unfinished task and one finished; the seed has nothing due now.
        Assert.Equal(new[] { "Write the plan" }, parts[0].get_SubTopics().Cast<Topic>().Select(t => t.Text));
        Assert.All(parts.Skip(1), p => Assert.Equal("No Matches", p.get_SubTopics().Cast<Topic>().Single().Text));

        // Editing the dashboard gives its parts its sites.
        AppSiteConnections.UIAddConnection("Project Y", "http://127.0.0.1:18514/sites/y");
        // Queued before EditBusinessTopic, which opens the site dialog modally; the step checks
        // the Project Y node and finishes.
        Drive(f =>
        {
            var y = All(f).OfType<TreeView>().FirstOrDefault()?.Nodes.Cast<TreeNode>().FirstOrDefault(n => n.Text.Contains("Project Y"));
            if (y == null) return false;
            y.Checked = true;
            Click(f, "Finish");
            return true;
        });
        Assert.True(((TopicClass)map.CentralTopic).EditBusinessTopic());
        // Every part gets both sites, each URL ending in a slash.
        Assert.All(parts, p => Assert.Equal(new[] { SiteUrl + "/", "http://127.0.0.1:18514/sites/y/" },
            MMUtils.GetSPConnections(p).Items.Cast<SPSiteConnection>().Select(c => c.SiteUrl)));
    }

    [Fact]
    public void ImportResourcesFillsTheHostsResourceListWithTheSiteMembers()
    {
        ChooseSite();
        Run("Import Resources");
        var manager = (CustomResourcesManagerClass)_app.CustomResourcesManager;
        // Flattens the resources of every list in the manager into their display names.
        Func<string[]> names = () => manager.Lists.Values.SelectMany(l => l.Cast<CustomResource>()).Select(r => r.DisplayName).ToArray();
        Pump(() => names().Length == 2, 10000);
        // Sorted first, so the order the import adds them in doesn't matter.
        Assert.Equal(new[] { "Ann Smith", "Bo Berg" }, names().OrderBy(n => n));
        // One list, keyed by the site URL with its trailing slash.
        Assert.Equal(SiteUrl + "/", manager.Lists.Keys.Single());
    }

    [Fact]
    public void ImportCategoriesPutsTheListsCategoriesInTheMapsMarkerGroup()
    {
        // Three pages: sites, then lists, then views.
        Drive(f =>
        {
            var sites = All(f).OfType<TreeView>().FirstOrDefault();
            if (sites == null || sites.Nodes.Count == 0) return false;
            sites.Nodes[0].Checked = true;
            Click(f, "Next >");
            return true;
        }, f =>
        {
            var lists = All(f).OfType<ListView>().FirstOrDefault();
            var tasks = lists?.Items.Cast<ListViewItem>().FirstOrDefault(i => i.Text == "Tasks");
            if (tasks == null) return false;
            // This step clicks nothing; the next step waits until a ComboBox has items before
            // clicking Finish.
            tasks.Checked = tasks.Selected = true;
            return true;
        }, f =>
        {
            var views = All(f).OfType<ComboBox>().FirstOrDefault();
            if (views == null || views.Items.Count == 0) return false;
            Click(f, "Finish");
            return true;
        });
        Run("Import Categories");
        // Null until the Categories group exists, which is what the wait keys on.
        Func<string[]> labels = () => MMUtils.GetMapMarkerGroup(_app.ActiveDocument, "Categories", false)?.Cast<MapMarker>().Select(m => m.Label).ToArray();
        Pump(() => labels() != null, 10000);
        Assert.Equal(new[] { "Red", "Blue" }, labels());
    }

    [Fact]
    public void PublishedSharePointLinksBecomeSiteConnections()
    {
        // A published link with a page URL under the site; the connection made from it is expected
        // as the site URL only.
        const string key = TelmeTro.Utilities.PublishedLinks.PublishedLinksKey + @"\Project Y";
        using (var link = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(key))
            link.SetValue("Url", "http://127.0.0.1:18514/sites/y/default.aspx");
        try
        {
            bool done = false;
            var worker = new TelmeTro.Utilities.SPHiveWorker(); // as the add-in's start runs it
            // done is set to the ok value the worker reports, so a failed run doesn't end the wait
            // early with success.
            worker.Finished += (s, ok) => done = ok;
            worker.StartWork();
            Pump(() => done, 15000);
            Assert.Equal(new[] { SiteUrl + "/", "http://127.0.0.1:18514/sites/y/" }, AppSiteConnections.Connections.Items.Cast<SPSiteConnection>().Select(c => c.SiteUrl));
        }
        finally
        {
            // Deletes the test's link even if an assertion fails; false means no error if the key
            // is already gone.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(key, false);
        }
    }

    [Fact]
    public void OptionsAreStoredAndReadBack()
    {
        // The current value is read so the test flips it whichever way it stands.
        bool refresh = TelmeTro.Properties.Settings.Default.RefreshOnMapOpen;
        bool? shown = null;
        // Starts from false so choosing edit mode below is a change.
        TelmeTro.Properties.Settings.Default.DefaultItemURLIsEdit = false;
        // Steps: change and OK on the first Options form, close the next other form, then read the
        // checkbox on a second Options form and Cancel.
        Drive(f =>
        {
            if (f.Text != "Options") return false;
            All(f).OfType<CheckBox>().Single(c => c.Name == "chkRefreshOnOpen").Checked = !refresh;
            All(f).OfType<RadioButton>().Single(c => c.Name == "rbtnOpenItemInEditMode").Checked = true;
            Click(f, "OK");
            return true;
        }, f =>
        {
            if (f.Text == "Options") return false;
            f.Close(); // the warning that items now open in edit mode
            return true;
        }, f =>
        {
            if (f.Text != "Options") return false;
            shown = All(f).OfType<CheckBox>().Single(c => c.Name == "chkRefreshOnOpen").Checked;
            Click(f, "Cancel");
            return true;
        });
        Assert.Equal(DialogResult.OK, _app.OptionPaneList.ShowDialog(null));
        // Reload rereads the stored settings, so the checks below prove the values were saved, not
        // just held in memory.
        TelmeTro.Properties.Settings.Default.Reload();
        Assert.Equal(!refresh, TelmeTro.Properties.Settings.Default.RefreshOnMapOpen);
        Assert.True(TelmeTro.Properties.Settings.Default.DefaultItemURLIsEdit);
        // The second open runs the third step, which records what the form shows from the stored
        // settings.
        _app.OptionPaneList.ShowDialog(null);
        Assert.Equal(!refresh, shown);
    }

    [Fact]
    public void TheActivityWindowShowsTheWorkAndClearsAndLoadsALog()
    {
        var settings = TelmeTro.Properties.Settings.Default;
        // Saved before reconnecting so the add-in sees it when it connects.
        settings.ShowSyncActivityWindow = true;
        settings.Save();
        try
        {
            AddIns.Disconnect(_addIn);
            _app.TrialExpired = true; // its reminder is off
            _addIn = AddIns.Connect(_app, typeof(TelmeTro.Connect).Assembly);
            // The condition never holds, so the whole 1500 ms passes before going on.
            Pump(() => false, 1500);
            MMAppContext.Instance.AddInEnabled = true;
            _app.TrialExpired = false;
            var map = (DocumentClass)_app.ActiveDocument;
            map.Selected.Add(map.CentralTopic.AddSubTopic("Buy paint"));
            PickList("Notes");
            Run("Send to SharePoint");

            // Last, so the pane made by this connection is used rather than one from the first
            // connection.
            var window = _app.Panes.Items.Last(p => p.Caption == "SharePoint Progress").Form;
            var tree = All(window).OfType<TreeView>().Single();
            Pump(() => Items("Notes").Contains("Buy paint"), 10000);
            // A further 500 ms passes after the item appears before the tree is checked.
            Pump(() => false, 500);
            window.Show(); // as the host shows its visible pane
            Assert.Contains(tree.Nodes.Cast<TreeNode>(), n => n.Text.Contains("Completed"));
            ((TelmeTro.UI_Components.frmAddInReporter)window).LoadLogFile(Logging.Path); // the running session's, open for writing
            // Clear must empty the tree even after the live log was loaded.
            All(window).OfType<Button>().Single(b => b.Text == "Clear").PerformClick();
            Assert.Empty(tree.Nodes);
            // A log of an earlier session.
            string log = Path.Combine(Path.GetDirectoryName(Logging.Path), "earlier.log");
            File.WriteAllText(log, "12/15/2026 02:45:59 Done\n12/15/2026 02:45:59 <AddMessage ParentPath=\"\"Key=\"52\"Start=\"12/15/2026 02:45:59\"" +
                "MSGType=\"Starting\"End=\"\"Duration=\"\"Append=\"False\">SPCONN: Testing the connection to x | Started</AddMessage>\n");
            ((TelmeTro.UI_Components.frmAddInReporter)window).LoadLogFile(log);
            // The file holds one message line, which must give exactly one node.
            Assert.Contains("Testing the connection to x", tree.Nodes.Cast<TreeNode>().Single().Text);
        }
        finally
        {
            // Restored and saved even if the test fails, so later tests don't open the window.
            settings.ShowSyncActivityWindow = false;
            settings.Save();
        }
    }

    /// <summary>The wizard's sites: the stand-in's site, then Finish.</summary>
    static void ChooseSite() => Drive(f =>
    {
        var sites = All(f).OfType<TreeView>().FirstOrDefault();
        if (sites == null || sites.Nodes.Count == 0) return false;
        sites.Nodes[0].Checked = true;
        Click(f, "Finish");
        return true;
    });

    /// <summary>The dialog of SPItem.DialogCreate: the stand-in's site, then the list.</summary>
    static void PickList(string title) => Drive(f =>
    {
        var lists = All(f).OfType<ListBox>().FirstOrDefault();
        if (lists == null || lists.Items.Count == 0) return false;
        lists.SelectedItem = lists.Items.Cast<DraraVan.Connectors.List>().Single(l => l.DisplayName == title);
        Click(f, "Finish");
        return true;
    });

    void Run(string caption)
    {
        // The caption's first line is compared; Last picks the most recently listed command when
        // several match.
        var command = _app.AllCommands.Items.Last(c => c.Caption != null && c.Caption.Split('\n')[0] == caption);
        // The command's enabled state is updated and asserted before clicking, so a disabled
        // command fails here rather than doing nothing.
        command.DoUpdateState(out bool enabled, out _);
        Assert.True(enabled, caption);
        command.DoClick();
    }

    /// <summary>The list's items as the stand-in answers them.</summary>
    static string Items(string list) => Lists(SiteUrl, "GetListItems", list);


    /// <summary>Hands each open form to the steps in turn; after 20 s every form is closed so no dialog waits forever.</summary>
    static readonly List<System.Windows.Forms.Timer> Drivers = new List<System.Windows.Forms.Timer>();

    static void Drive(params Func<Form, bool>[] steps)
    {
        // Index of the next step to run; the steps run in order and each succeeds once.
        int next = 0;
        DateTime end = DateTime.Now.AddSeconds(20);
        // A Windows Forms timer ticks on the UI thread, and a modal dialog's message loop keeps it
        // ticking while the test code waits.
        var timer = new System.Windows.Forms.Timer { Interval = 100 };
        Drivers.Add(timer);
        timer.Tick += (s, e) =>
        {
            var forms = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray();
            // Once every step has run, or the deadline passes, each tick closes the visible forms;
            // the timer is disposed only on a tick that finds none.
            if (next == steps.Length || DateTime.Now > end)
            {
                foreach (var f in forms) f.Close();
                if (forms.Length == 0) timer.Dispose();
                return;
            }
            // Any stops at the first form the step accepts; success moves to the next step and
            // gives it a new 20 s.
            if (forms.Any(f => steps[next](f))) { next++; end = DateTime.Now.AddSeconds(20); }
        };
        timer.Start();
    }
}
