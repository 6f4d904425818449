/*
 * Tests list and site-explorer map parts against a local SharePointServer seeded from seed.xml on
 * port 18513, inside an in-process host ApplicationClass. Part builds a part topic from a
 * SyncDefinition. Refresh runs SyncManager on a WinForms synchronization context and pumps
 * messages until the part leaves the Busy variation. Server-side changes go through Lists, which
 * calls the SOAP Lists service the way another client would. WinForms timers answer the wizards
 * and message boxes that commands open, and they only tick while Pump or a modal loop is
 * processing messages. The constructor's order matters: the window handle comes before hWnd, the
 * server starts before the add-in connects, and the site connection is added after
 * ConnectBehindLicence, which clears all connections.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Elnerex.MindManager.Host;
using Elnerex.MindManager.Interop;
using DraraVan.Connectors;
using SharePointStub;
using TelmeTro;
using TelmeTro.Data;
using TelmeTro.SiteConnections;
using Xunit;
using Application = System.Windows.Forms.Application;
using Control = System.Windows.Forms.Control;
using static StartTests;

/// <summary>Map parts of TelmeTro against the SharePoint stand-in, in the host stand-in, behind the licence check.</summary>
public class MapPartTests : IDisposable
{
    readonly ApplicationClass _app = new ApplicationClass(MmEdition.mmEdition17Enterprise);
    readonly Control _hostWindow = new Control();
    readonly SharePointServer _server = new SharePointServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.xml"));
    readonly Extensibility.IDTExtensibility2 _addIn;
    readonly DocumentClass _map;
    readonly SPSiteConnection _connection;

    public MapPartTests()
    {
        // The add-in's asynchronous callbacks post back to this thread through this context, and
        // Pump's DoEvents then runs them.
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        // CreateControl forces the window handle into existence, so Handle is valid when it is
        // passed to the host.
        _hostWindow.CreateControl();
        _app.hWnd = _hostWindow.Handle.ToInt32();
        _map = (DocumentClass)_app.Documents.Add(true);
        _server.Start(18513);
        _addIn = ConnectBehindLicence(_app);
        // Gives commands that act on the selection a target from the start.
        _map.Selected.Add(_map.CentralTopic);
        // This must follow ConnectBehindLicence, because that call clears
        // AppSiteConnections.Connections and would drop a connection added earlier.
        _connection = AppSiteConnections.UIAddConnection("Project X", Site);
    }

    public void Dispose()
    {
        AddIns.Disconnect(_addIn);
        _server.Stop();
        _hostWindow.Dispose();
    }

    [Fact]
    public void ANewListPartOpensItsWizardAndCancellingItRemovesThePart()
    {
        var opened = new List<string>();
        var timer = new System.Windows.Forms.Timer { Interval = 300 };
        // Each tick closes every visible form and records its type name, so the wizard is
        // dismissed without finishing. ToArray copies OpenForms first, because closing a form
        // changes that collection while it is being enumerated.
        timer.Tick += (s, e) => { foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray()) { opened.Add(f.GetType().Name); f.Close(); } };
        timer.Start();
        Click("List");
        // With a condition that never holds, Pump simply runs the message loop for the full 2 s so
        // the timer can act.
        Pump(() => false, 2000);
        timer.Dispose();
        Assert.Contains("frmSyncDefinitionWizard", opened);
        // Zero subtopics under the central topic means cancelling the wizard left no part behind.
        Assert.Equal(0, _map.CentralTopic.get_SubTopics(false).Count);
    }

    [Fact]
    public void AListPartFollowsTheStandInOnEachRefresh()
    {
        var part = Part(TasksList());
        Refresh(part);
        Assert.Equal(new[] { "Write the plan", "Build the prototype", "Review the prototype" }, Texts(part));
        Assert.Equal(MMUtils.SPMapPartVariation.Normal, State(part));

        // The batch adds one item, renames item 2 and deletes item 3. The next refresh must show
        // all three changes, with the new item after the surviving seeded ones.
        Lists(Site, "UpdateListItems", "Tasks",
            "<Method ID=\"1\" Cmd=\"New\"><Field Name=\"Title\">Ship it</Field></Method>" +
            "<Method ID=\"2\" Cmd=\"Update\"><Field Name=\"ID\">2</Field><Field Name=\"Title\">Build the model</Field></Method>" +
            "<Method ID=\"3\" Cmd=\"Delete\"><Field Name=\"ID\">3</Field></Method>");
        Refresh(part);
        Assert.Equal(new[] { "Write the plan", "Build the model", "Ship it" }, Texts(part));

        // A part's topic edited in the map is written back with the people it is assigned to.
        part.get_SubTopics(false).Cast<Topic>().ElementAt(1).Text = "Build the frame";
        // Splits the GetListItems response at each "<z:row" and keeps the one fragment for item 2.
        // Single throws if that item is missing or matched twice.
        Func<string> item = () => Lists(Site, "GetListItems", "Tasks")
            .Split(new[] { "<z:row" }, StringSplitOptions.None).Single(r => r.Contains("ows_ID=\"2\""));
        // Write-back is asynchronous, so this polls the server for up to 15 s before the assignee
        // is checked. The assignee is in the lookup form ID;#name.
        Pump(() => item().Contains("Build the frame"), 15000);
        Assert.Contains("ows_AssignedTo=\"2;#Bo Berg\"", item());
    }

    [Fact]
    public void APartThatSelectsNothingSaysNoMatchesAndItsEditedDefinitionRefillsIt()
    {
        // No seeded task has Status Deferred, so the part's only child is the "No Matches"
        // placeholder.
        var part = Part(TasksList(new Predicate("Status", "Choice", Predicate.Comparisons.Equals, "Deferred")));
        Refresh(part);
        Assert.Equal(new[] { "No Matches" }, Texts(part));
        Assert.Equal(MMUtils.SPMapPartVariation.Normal, State(part));

        // the wizard again, as the host's Edit opens it at its review: back to the filter, the completed tasks this time
        var driver = new System.Windows.Forms.Timer { Interval = 300 };
        // Stays true until the filter page is reached. Until then every tick clicks Previous,
        // walking back from the review page.
        bool back = true;
        driver.Tick += (s, e) =>
        {
            var wizard = Application.OpenForms.OfType<TelmeTro.Wizards.frmSyncDefinitionWizard>().FirstOrDefault(f => f.Visible);
            if (wizard == null) return;
            // The filter page is recognised by a visible ComboBox that offers "Completed";
            // choosing it switches the driver to moving forward.
            var status = All(wizard).OfType<ComboBox>().FirstOrDefault(c => c.Visible && c.Items.Cast<object>().Any(o => o.ToString() == "Completed"));
            if (status != null)
            {
                status.SelectedIndex = status.Items.Cast<object>().ToList().FindIndex(o => o.ToString() == "Completed");
                back = false;
            }
            (back ? Button(wizard, "btnPrevious") : Button(wizard, "btnNext").Enabled ? Button(wizard, "btnNext") : Button(wizard, "btnFinish")).PerformClick();
        };
        driver.Start();
        // Set again right before the edit, as Refresh does, so the edit's asynchronous work posts
        // back to this thread.
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        // The driver's ticks run while this call is in progress, and the driver is disposed only
        // after it returns.
        bool edited = ((TopicClass)part).EditBusinessTopic();
        driver.Dispose();
        // Waits up to 15 s for the refill: the part is no longer Busy and its first child is no
        // longer the placeholder.
        Pump(() => State(part) != MMUtils.SPMapPartVariation.Busy && Texts(part)[0] != "No Matches", 15000);
        Assert.True(edited);
        Assert.Equal(new[] { "Write the plan" }, Texts(part));
    }

    [Fact]
    public void AFailedRefreshShowsTheErrorStateAndItsDetails()
    {
        var part = Part(TasksList());
        // With the server stopped, the refresh cannot reach the site and the part ends in the
        // Error variation.
        _server.Stop();
        Refresh(part);
        Assert.Equal(MMUtils.SPMapPartVariation.Error, State(part));

        var shown = new List<string>();
        var closer = new System.Windows.Forms.Timer { Interval = 200 };
        // Reads each visible form's non-public msgbox_text field through reflection. Forms without
        // that field record null; then each form is closed.
        closer.Tick += (s, e) => { foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray()) { shown.Add(f.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)?.GetValue(f) as string); f.Close(); } };
        closer.Start();
        Select(part);
        Command("SPMapPartErrorDetails").DoClick();
        closer.Dispose();
        // The error details must name the address the failed refresh tried to reach.
        Assert.Contains(shown, t => t != null && t.Contains("127.0.0.1:18513"));
    }

    [Fact]
    public void CancelStopsARunningRefreshAndTheNextRefreshRuns()
    {
        var part = Part(TasksList());
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        // Started without Refresh's wait, so the refresh is still running when Cancel is checked
        // and clicked.
        TelmeTro.Commands.SyncManager.Instance.RefreshMapPart(part, true);
        // Cancel is enabled only while a refresh runs: it is true here and false after the cancel
        // below.
        Assert.True(Enabled("SPMapPartCancel", part));
        Command("SPMapPartCancel").DoClick();
        Pump(() => false, 2000);
        Assert.Equal(MMUtils.SPMapPartVariation.Cancel, State(part));
        Assert.Empty(Texts(part));
        Assert.False(Enabled("SPMapPartCancel", part));

        // A cancelled part is not stuck; the next full refresh fills all three seeded tasks.
        Refresh(part);
        Assert.Equal(3, Texts(part).Length);
    }

    [Fact]
    public void ADisconnectedPartKeepsItsTopicsAndIsNoLongerRefreshed()
    {
        var part = Part(TasksList());
        Refresh(part);
        Select(part);
        Command("SPMapPartDisconnect").DoClick();
        // After Disconnect the topic is no longer recognised as a map part, while its children
        // stay in place.
        Assert.False(TelmeTro.MMHelpers.MMTopic.IsSPAIMapPart(part));
        Lists(Site, "UpdateListItems", "Tasks",
            "<Method ID=\"1\" Cmd=\"New\"><Field Name=\"Title\">Ship it</Field></Method>");
        // A whole-map refresh no longer includes the disconnected part, so the item added on the
        // server never appears and the three old topics remain.
        TelmeTro.Commands.SyncManager.Instance.RefreshMap(_map, true, null, false);
        Pump(() => false, 2000);
        Assert.Equal(new[] { "Write the plan", "Build the prototype", "Review the prototype" }, Texts(part));
    }

    [Fact]
    public void ASiteExplorerPartGroupsItsItemsByServerSiteAndListOnEveryRefresh()
    {
        // The grouping nests items under server, site, list and then item, and IncludeSubSites
        // brings in the Design subsite with its own tasks list.
        var def = new SyncDefinition(SyncDefinitionType.SiteExplorer) { IncludeSubSites = true, PreDefinedGrouping = GroupingManager.PreDefinedGroupingSet.ServerSiteTypeList };
        def.ObjectTypes.Add(DraraVan.Connectors.List.ListTypes.Tasks);
        var part = Part(def);
        const string grouped = "Part(127.0.0.1(Project X(Tasks(Write the plan()Build the prototype()Review the prototype()))Design(Design Tasks(Sketch the screens()))))";
        Refresh(part);
        Assert.Equal(grouped, Tree(part));
        // A second refresh must rebuild the same tree instead of adding a second copy of the
        // groups.
        Refresh(part);
        Assert.Equal(grouped, Tree(part));
    }

    /// <summary>
    /// Renders a topic as its text followed by its children in parentheses, recursively and in map
    /// order. A leaf such as "Sketch the screens" renders as "Sketch the screens()".
    /// </summary>
    static string Tree(Topic t) => t.Text + "(" + string.Concat(t.get_SubTopics(false).Cast<Topic>().Select(Tree)) + ")";

    const string Site = "http://127.0.0.1:18513/sites/x";
    const string TasksID = "{8A1E2F10-0000-4000-8000-000000000107}";

    /// <summary>A List part's definition as the wizard stores it: the Tasks list in its default view, with the filter when one is given.</summary>
    SyncDefinition TasksList(Predicate filter = null)
    {
        var def = new SyncDefinition(SyncDefinitionType.SharePointList);
        def.ObjectTypes.Add(DraraVan.Connectors.List.ListTypes.Tasks);
        // The list and view identifiers have to match the Tasks list of the site loaded from
        // seed.xml for the part to find its items.
        def.SiteListViews.Add(new SPSiteListView(_connection, TasksID, "{5C0B7A20-0000-4000-8000-000000000001}"));
        if (filter != null)
        {
            var query = new Query();
            // A single predicate joined with And is the whole filter.
            query.AddPredicate(Query.Conjunctions.And, filter);
            def.SetQuery(query);
        }
        return def;
    }

    /// <summary>A map part of the stand-in's site holding the definition, as the wizard's Finish leaves it.</summary>
    Topic Part(SyncDefinition def)
    {
        var part = _map.CentralTopic.AddSubTopic("Part");
        // The connection is added before StoreWithTopic, so the definition stored on the topic
        // carries it.
        def.SiteConnections.AddSiteConnection(_connection);
        SyncDefinition.StoreWithTopic(part, def, true);
        // The business type URI together with the GUID registered on the map is what makes the
        // topic a map part for the add-in's commands and refreshes.
        part.BusinessTopic.BusinessTypeUri = SPConnectorBusinessTopic.GetSPAIBusinessTopicUri();
        MMUtils.AddSPAIMapPartGuid(_map, part.Guid);
        return part;
    }

    /// <summary>
    /// Child texts in map order, unlike the sorted Texts of SearchPartTests.
    /// </summary>
    static string[] Texts(Topic t) => t.get_SubTopics(false).Cast<Topic>().Select(s => s.Text).ToArray();

    /// <summary>
    /// A refresh on the host's context, as in the runner: under xunit's own, the test would wait at
    /// its end for DraraVan's asynchronous operations, which are never marked completed.
    /// </summary>
    static void Refresh(Topic part)
    {
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        TelmeTro.Commands.SyncManager.Instance.RefreshMapPart(part, true);
        // Pump returns silently after 15 s even if the part is still Busy; the caller's asserts
        // then report the failure.
        Pump(() => State(part) != MMUtils.SPMapPartVariation.Busy, 15000);
    }

    /// <summary>
    /// The variation, Busy, Normal, Error or Cancel, is read from the topic's two business-type
    /// URIs.
    /// </summary>
    static MMUtils.SPMapPartVariation State(Topic t) => TelmeTro.MMHelpers.TopicVariation.GetVariationFromUri(t.BusinessTopic.BusinessTypeUri, t.BusinessTopic.BusinessTypeVariationUri);

    void Select(Topic t)
    {
        _map.Selected.RemoveAll();
        _map.Selected.Add(t);
    }

    /// <summary>
    /// Single throws when no command, or more than one, has that name.
    /// </summary>
    CommandClass Command(string name) => _app.AllCommands.Items.Single(c => c.Name == name);

    bool Enabled(string name, Topic part)
    {
        Select(part);
        // DoUpdateState reports the enabled state for the current selection, which is why Select
        // runs first.
        Command(name).DoUpdateState(out bool enabled, out _);
        return enabled;
    }

    /// <summary>
    /// Compares only the caption's first line, the part before any '\n'; First takes the first
    /// command that matches.
    /// </summary>
    void Click(string entry) => _app.AllCommands.Items.First(c => c.Caption.Split('\n')[0] == entry).DoClick();
}
