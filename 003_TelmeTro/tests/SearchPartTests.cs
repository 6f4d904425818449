/*
 * Tests search parts, the per-kind list parts, site explorer parts, linked result topics and the
 * refresh commands against a local SharePointServer seeded from seed13b.xml on port 18515. AddPart
 * creates each part through its ribbon entry and drives the wizard with a timer, filling every
 * page from the pick string and pressing Next until Finish is available. It then waits for the
 * first refresh to fill the part. Server-side edits go through Lists, and Texts and Tree sort the
 * topic names, so the assertions do not depend on the order the add-in uses. Dispose closes any
 * leftover forms before disconnecting the add-in and stopping the server.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Elnerex.MindManager.Host;
using Elnerex.MindManager.Interop;
using SharePointStub;
using TelmeTro;
using TelmeTro.MMHelpers;
using TelmeTro.SiteConnections;
using Xunit;
using Application = System.Windows.Forms.Application;
using Control = System.Windows.Forms.Control;
using static StartTests;

/// <summary>Search parts, the other part kinds, linked topics and the refresh commands against the SharePoint stand-in (port 18515).</summary>
public class SearchPartTests : IDisposable
{
    /// <summary>
    /// The site root. Its "/venue" subsite holds the Venue Tasks list that the search and site
    /// explorer results also reach.
    /// </summary>
    const string SiteUrl = "http://127.0.0.1:18515/sites/s";
    readonly ApplicationClass _app = new ApplicationClass(MmEdition.mmEdition17Enterprise);
    readonly Control _hostWindow = new Control();
    readonly SharePointServer _server = new SharePointServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed13b.xml"));
    readonly Extensibility.IDTExtensibility2 _addIn;
    readonly DocumentClass _map;

    /// <summary>A map in an Enterprise host with the add-in connected behind the licence check, and a site connection to the stand-in.</summary>
    public SearchPartTests()
    {
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        _hostWindow.CreateControl();
        _app.hWnd = _hostWindow.Handle.ToInt32();
        _map = (DocumentClass)_app.Documents.Add(true);
        _server.Start(18515);
        _addIn = ConnectBehindLicence(_app);
        // Added after ConnectBehindLicence, which clears all site connections.
        AppSiteConnections.UIAddConnection("Launch", SiteUrl);
        _map.Selected.Add(_map.CentralTopic);
    }

    public void Dispose()
    {
        // Closes any wizard or dialog still open, for example after an AddPart that timed out, so
        // the next test does not start behind it. ToArray copies OpenForms because closing a form
        // changes it.
        foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) f.Close();
        AddIns.Disconnect(_addIn);
        _server.Stop();
        _hostWindow.Dispose();
    }

    [Fact]
    public void ASearchPartFillsWithTheMatchingItemsAndFollowsTheStandInOnRefresh()
    {
        var part = AddPart("Search", "Plan");
        Assert.Equal(new[] { "Plan B", "Plan the launch", "Plan the seating" }, Texts(part));
        Assert.Contains("ows_Modified=\"2024-03-08 16:00:00\"", Lists(SiteUrl + "/venue", "GetListItems", "Venue Tasks")); // the refresh wrote nothing back

        // The first batch renames Tasks item 1. The second adds "Plan C" to Ideas and deletes
        // Ideas item 1, "Plan B".
        Lists(SiteUrl, "UpdateListItems", "Tasks", "<Method ID='1' Cmd='Update'><Field Name='ID'>1</Field><Field Name='Title'>Plan the launch day</Field></Method>");
        Lists(SiteUrl, "UpdateListItems", "Ideas", "<Method ID='1' Cmd='New'><Field Name='Title'>Plan C</Field></Method><Method ID='2' Cmd='Delete'><Field Name='ID'>1</Field></Method>");
        // Refreshes the part itself; the Pump waits up to 20 s for both the addition and the
        // removal to show.
        part.BusinessTopic.Refresh();
        Pump(() => Texts(part).Contains("Plan C") && !Texts(part).Contains("Plan B"), 20000);
        Assert.Equal(new[] { "Plan C", "Plan the launch day", "Plan the seating" }, Texts(part));

        // an item topic edited in the part is written back, its resources as the site's members
        var topic = part.get_SubTopics(false).Cast<Topic>().Single(t => t.Text == "Plan the launch day");
        // The assignee, due date and title are all changed on one topic; the wait below watches
        // only the title, and the other two are then checked in the same server row.
        topic.Task.Resources = "Ann Smith";
        topic.Task.DueDate = new DateTime(2024, 5, 10);
        topic.Text = "Plan the launch week";
        Pump(() => Lists(SiteUrl, "GetListItems", "Tasks").Contains("Plan the launch week"), 15000);
        string item = Lists(SiteUrl, "GetListItems", "Tasks").Split(new[] { "<z:row" }, StringSplitOptions.None).Single(r => r.Contains("Plan the launch week"));
        // The resource name comes back as a site member in lookup form ID;#name.
        Assert.Contains("ows_AssignedTo=\"1;#Ann Smith\"", item);
        // Only the date part is matched, so the stored time of day does not matter.
        Assert.Contains("ows_DueDate=\"2024-05-10", item);
    }

    /// <summary>Each kind's wizard selects its lists its own way; each part fills with the items of those lists, grouped as its kind says.</summary>
    [Theory]
    [InlineData("Custom List", "Ideas", "Plan B")]
    [InlineData("Documents", "", "Budget, Minutes")]
    [InlineData("Images", "", "Logo")]
    [InlineData("Calendar", "", "Launch party")]
    [InlineData("Tasks", "Tasks", "Bake the cake, Plan the launch")]
    [InlineData("Issues", "", "Venue too small")]
    [InlineData("Site Explorer", "Tasks", "127.0.0.1(Launch(Tasks(Bake the cake, Plan the launch)), Venue(Venue Tasks(Plan the seating)))")]
    public void EachKindOfPartFillsWithTheItemsOfItsLists(string entry, string pick, string items)
    {
        // pick names the list, item type or keyword the wizard chooses. An empty pick chooses
        // nothing by name, leaving the first site node and the wizard's own defaults to decide.
        var part = AddPart(entry, pick);
        Assert.Equal(items, Tree(part));
        if (entry == "Documents" || entry == "Images") // each topic links to its own file
            Assert.All(part.get_SubTopics(false).Cast<Topic>(), t => Assert.Matches("^" + SiteUrl + "/(Shared Documents|Pictures)/" + t.Text + @"\.\w+$", t.Hyperlink.Address));
    }

    /// <summary>
    /// Joins a topic's children as a sorted, comma-separated list, adding a child's own children in
    /// parentheses only when it has any. Unlike the Tree in MapPartTests, the topic's own text is
    /// left out, so a part with items "B" and "A(C)" renders as "A(C), B".
    /// </summary>
    static string Tree(Topic t) => string.Join(", ", t.get_SubTopics(false).Cast<Topic>().Select(s => s.Text + (s.get_SubTopics(false).Count > 0 ? "(" + Tree(s) + ")" : "")).OrderBy(s => s));

    [Fact]
    public void ALinkedResultTopicFollowsItsOwnItemAndIsDisconnected()
    {
        var part = AddPart("Tasks", "Tasks");
        var topic = part.get_SubTopics(false).Cast<Topic>().Single(t => t.Text == "Plan the launch");
        Lists(SiteUrl, "UpdateListItems", "Tasks", "<Method ID='1' Cmd='Update'><Field Name='ID'>1</Field><Field Name='Title'>Plan the launch day</Field></Method>" +
            "<Method ID='2' Cmd='Update'><Field Name='ID'>2</Field><Field Name='Title'>Bake two cakes</Field></Method>");
        // Refreshes only the linked item's topic: item 1's new title arrives, while item 2's
        // rename is not picked up, so "Bake the cake" stays.
        topic.BusinessTopic.Refresh();
        Pump(() => topic.Text == "Plan the launch day", 10000);
        Assert.Equal(new[] { "Bake the cake", "Plan the launch day" }, Texts(part)); // the item's topic alone

        _map.Selected.RemoveAll();
        _map.Selected.Add(topic);
        _app.AllCommands.Items.Single(c => c.Name == "SPLinkedTopicDisconnect").DoClick();
        // Disconnect leaves a plain topic: it is no longer synchronized and its business type URI
        // is empty.
        Assert.False(MMTopic.IsSynchronizedTopic(topic));
        Assert.Equal("", topic.BusinessTopic.BusinessTypeUri);
    }

    [Fact]
    public void RefreshSelectedRefreshAllAndThePeriodicRefreshFollowTheStandIn()
    {
        var part = AddPart("Custom List", "Ideas");
        _map.Selected.RemoveAll();
        _map.Selected.Add(part);
        // Each step adds an item named after itself and must then see it arrive through its own
        // kind of refresh: a ribbon entry for the first two, the periodic timer for the last.
        foreach (var step in new[] { "Refresh Selected", "Refresh All", "periodic" })
        {
            Lists(SiteUrl, "UpdateListItems", "Ideas", "<Method ID='1' Cmd='New'><Field Name='Title'>" + step + "</Field></Method>");
            if (step != "periodic") Click(step);
            else
            {
                TelmeTro.Properties.Settings.Default.PeriodicRefreshEnabled = true;
                // A 500 ms interval keeps the wait short; the value is read by
                // InitializePeriodicRefresh.
                TelmeTro.Properties.Settings.Default.PeriodicRefreshInterval = 500; // ms; the options offer minutes
                TelmeTro.Commands.SyncManager.Instance.InitializePeriodicRefresh();
                // Reload discards the unsaved values set above, so they do not carry into later
                // tests or settings.
                TelmeTro.Properties.Settings.Default.Reload(); // its timer runs until the add-in disconnects
            }
            Pump(() => Texts(part).Contains(step), 15000);
            Assert.Contains(step, Texts(part));
        }
    }

    /// <summary>
    /// Adds a part through its ribbon entry and walks its wizard to Finish: the first site, the list,
    /// item type or type of items named by pick (or pick as the search's keywords); then waits for the refresh.
    /// </summary>
    Topic AddPart(string entry, string pick)
    {
        // The count is taken before the entry is clicked, so the new part is taken as the child
        // just after the parts already there.
        int parts = _map.CentralTopic.get_SubTopics(false).Count;
        bool finished = false;
        var timer = new System.Windows.Forms.Timer { Interval = 300 };
        timer.Tick += (s, e) =>
        {
            var f = Application.OpenForms.OfType<TelmeTro.Wizards.frmSyncDefinitionWizard>().FirstOrDefault(w => w.Visible);
            if (f == null) return;
            // The timer stops while a page is being handled because the Pump below calls DoEvents,
            // which would otherwise run this handler again in the middle of itself. It restarts at
            // the end unless Finish was pressed.
            timer.Stop();
            var tree = All(f).OfType<TreeView>().FirstOrDefault(t => t.Visible);
            // Checks the first node of the visible tree, the first site.
            if (tree != null && tree.Nodes.Count > 0) tree.Nodes[0].Checked = true;
            // Only keyword filters that still have no filter receive the keyword, so a page seen
            // on a later tick does not get it twice.
            foreach (var k in All(f).OfType<TelmeTro.Filter_Components.filterUIKeywords>().Where(k => k.Visible && !k.HasFilter))
            {
                All(k).OfType<TextBox>().First().Text = pick;
                All(k).OfType<Button>().First(b => b.Name == "btnAddKeyword").PerformClick();
            }
            // List views that already have a selection are left alone. In the others, the items
            // whose text equals pick are selected and checked.
            foreach (var l in All(f).OfType<ListView>().Where(l => l.Visible && l.SelectedItems.Count == 0))
                foreach (ListViewItem i in l.Items) if (i.Text == pick) i.Selected = i.Checked = true;
            foreach (var c in All(f).OfType<CheckBox>().Where(c => c.Visible && c.Text == pick)) c.Checked = true;
            foreach (var r in All(f).OfType<RadioButton>().Where(r => r.Visible && r.Text == pick)) r.Checked = true;
            // Gives the page 800 ms to react to the choices before its buttons are read.
            Pump(() => false, 800);
            Button next = Button(f, "btnNext"), finish = Button(f, "btnFinish");
            if (next.Visible && next.Enabled) next.PerformClick();
            else if (finish.Enabled) { finish.PerformClick(); finished = true; timer.Dispose(); return; }
            timer.Start();
        };
        timer.Start();
        Click(entry);
        // Waits up to 30 s for Finish, which also covers the wizard's page changes.
        Pump(() => finished, 30000);
        var part = (Topic)_map.CentralTopic.get_SubTopics(false)[parts + 1];
        // The first refresh counts as done when the part is not Busy and has at least one child;
        // after 20 s the part is returned as it is.
        Pump(() => TopicVariation.GetVariation(part) != MMUtils.SPMapPartVariation.Busy && part.get_SubTopics(false).Count > 0, 20000);
        return part;
    }

    /// <summary>
    /// Sorted, so the assertions do not depend on the order the add-in gives the result topics.
    /// </summary>
    static string[] Texts(Topic part) => part.get_SubTopics(false).Cast<Topic>().Select(t => t.Text).OrderBy(t => t).ToArray();

    void Click(string entry) => _app.AllCommands.Items.First(c => c.Caption.Split('\n')[0] == entry).DoClick();
}
