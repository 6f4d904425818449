/*
 * Drives the definition wizard end to end, through the ribbon entries that open it, against a
 * SharePointStub server process started on port 18512. Each test gets a fresh host application
 * with a created window handle, an open map, the add-in connected and one site connection
 * registered. A test first schedules Drive steps that look for the wizard among the visible forms,
 * fill the stage shown and press Next or Finish. It then clicks the command and waits with Pump
 * while the timer-run steps do their work. Afterwards it checks the captured SyncDefinition and
 * what was written into the map. Dispose disconnects the add-in and stops the server process.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Elnerex.MindManager.Host;
using Elnerex.MindManager.Interop;
using TelmeTro;
using TelmeTro.Data;
using TelmeTro.MMHelpers;
using TelmeTro.SiteConnections;
using TelmeTro.Wizards;
using Xunit;
using Application = System.Windows.Forms.Application;
using Control = System.Windows.Forms.Control;
using static StartTests;

/// <summary>The definition wizard as the ribbon's entries open it, over the SharePoint stand-in on port 18512.</summary>
public class WizardTests : IDisposable
{
    /// <summary>
    /// The wizard stores this URL with a trailing slash, which is why the assertions compare
    /// against Site + "/".
    /// </summary>
    const string Site = "http://127.0.0.1:18512/sites/x";
    /// <summary>
    /// Five levels up from the test binary's folder, which is the folder that holds stubs/.
    /// </summary>
    static readonly string Root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
    readonly ApplicationClass _app = new ApplicationClass(MmEdition.mmEdition17Enterprise);
    readonly Control _hostWindow = new Control();
    /// <summary>
    /// The port and site path passed here must match Site; seed.xml supplies the lists, tasks and
    /// categories the assertions expect.
    /// </summary>
    readonly Process _sharePoint = Process.Start(new ProcessStartInfo("mono", $"\"{Root}/stubs/SharePoint/bin/Debug/net48/SharePointStub.exe\" 18512 \"{Root}/stubs/SharePoint/seed.xml\"") { UseShellExecute = false, RedirectStandardOutput = true });
    readonly Extensibility.IDTExtensibility2 _addIn;

    /// <summary>The add-in connected behind the licence check, with the stand-in's site among the user's connections.</summary>
    public WizardTests()
    {
        // Installed before any control exists, so work posted through
        // SynchronizationContext.Current on this thread goes to the Forms message loop that the
        // dialogs and Pump run.
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        _hostWindow.CreateControl();
        // The handle exists only after CreateControl, so the order of these two lines matters.
        _app.hWnd = _hostWindow.Handle.ToInt32();
        // Gives ActiveDocument a map, which every test casts and uses.
        _app.Documents.Add(true);
        _addIn = ConnectBehindLicence(_app);
        // Registers "Project X" for Site; the wizard's site tree shows it as its first node, and
        // later tests look it up by URL, name and key.
        AppSiteConnections.UIAddConnection("Project X", Site);
    }

    public void Dispose()
    {
        // xUnit builds and disposes one instance per test, so the process must be gone, and port
        // 18512 free, before the next constructor starts it again.
        AddIns.Disconnect(_addIn);
        _hostWindow.Dispose();
        _sharePoint.Kill();
        _sharePoint.WaitForExit();
    }

    [Theory]
    [InlineData("List", SyncDefinitionType.SharePointList)]
    [InlineData("Custom List", SyncDefinitionType.SharePointCustomList)]
    [InlineData("Calendar", SyncDefinitionType.MyCalendar)]
    [InlineData("Tasks", SyncDefinitionType.MyTasks)]
    [InlineData("Issues", SyncDefinitionType.Issues)]
    [InlineData("Documents", SyncDefinitionType.SharePointDocuments)]
    [InlineData("Images", SyncDefinitionType.Images)]
    [InlineData("Search", SyncDefinitionType.SharePointSearch)]
    [InlineData("Site Explorer", SyncDefinitionType.SiteExplorer)]
    [InlineData("New Dashboard", SyncDefinitionType.Dashboard)]
    [InlineData("Import Resources", SyncDefinitionType.ImportResources)]
    [InlineData("Import Categories", SyncDefinitionType.ImportCategories)]
    public void EachEntryWalksItsWizardToFinishAndStoresTheDefinition(string entry, SyncDefinitionType type)
    {
        var map = (DocumentClass)_app.ActiveDocument;
        // The central topic is selected so the new map part is created in its subtree, which is
        // where the part is searched for later.
        map.Selected.Add(map.CentralTopic);
        SyncDefinition finished = null;
        // Replaced by the text of the first visible label at each stage that cannot move on, so a
        // failed assert names the stage where the walk stopped.
        string stuck = "the wizard did not open";
        Drive(f =>
        {
            // Any other visible form makes the step return false, and the same step is tried again
            // on a later tick.
            if (!(f is frmSyncDefinitionWizard wizard)) return false;
            Pump(() => false, 1500);
            var tree = All(f).OfType<TreeView>().FirstOrDefault(t => t.Visible);
            if (tree != null && tree.Nodes.Count > 0) tree.Nodes[0].Checked = true;
            var radios = All(f).OfType<RadioButton>().Where(r => r.Visible).ToList();
            // Only when no radio is checked; OrderBy on Text != "Tasks" sorts false before true,
            // so "Tasks" comes first if present, otherwise the first visible radio.
            if (radios.Count > 0 && !radios.Any(r => r.Checked)) radios.OrderBy(r => r.Text != "Tasks").First().Checked = true;
            foreach (var box in All(f).OfType<CheckBox>().Where(c => c.Visible && c.Text == "Tasks")) box.Checked = true;
            // Keyword filters that are still empty get "plan", which the Search case checks in the
            // query.
            foreach (var keywords in All(f).OfType<TelmeTro.Filter_Components.filterUIKeywords>().Where(k => k.Visible && !k.HasFilter))
            {
                All(keywords).OfType<TextBox>().First().Text = "plan";
                Button(keywords, "btnAddKeyword").PerformClick();
            }
            // Picks "Completed" in any visible combo that offers it; FindIndex gives its position
            // among the items.
            foreach (var status in All(f).OfType<ComboBox>().Where(c => c.Visible && c.Items.Cast<object>().Any(o => o.ToString() == "Completed")))
                status.SelectedIndex = status.Items.Cast<object>().ToList().FindIndex(o => o.ToString() == "Completed");
            // Only lists with items and nothing selected are touched, so an earlier choice is not
            // overwritten.
            foreach (var list in All(f).OfType<ListView>().Where(l => l.Visible && l.Items.Count > 0 && l.SelectedItems.Count == 0))
            {
                list.Items[0].Selected = true;
                list.Items[0].Checked = true;
            }
            Pump(() => false, 1000);
            Button next = Button(f, "btnNext"), finish = Button(f, "btnFinish");
            // Next wins over Finish; returning false keeps this step for the following stage on a
            // later tick.
            if (next.Visible && next.Enabled) { next.PerformClick(); return false; }
            stuck = "stuck at " + All(f).OfType<Label>().First(l => l.Visible).Text;
            if (!finish.Enabled) return false;
            // Read while the form is still open, before Finish closes it.
            finished = wizard.SyncDef;
            finish.PerformClick();
            return true;
        });
        Command(entry).DoClick();
        Pump(() => finished != null, 60000);
        // A further wait after Finish so the part is written into the map before it is read back.
        Pump(() => false, 2000);

        Assert.True(finished != null, stuck);
        Assert.Equal(type, finished.SyncDefType);
        Assert.Equal(Site + "/", finished.SiteConnections.Items.Single().SiteUrl);
        if (type == SyncDefinitionType.SharePointSearch) Assert.Contains("plan", finished.GetQuery().Keywords);
        if (type == SyncDefinitionType.SharePointList) Assert.Contains("Completed", finished.GetQuery().ToXml()); // a status the stand-in's list offers
        if (type == SyncDefinitionType.ImportCategories) // the chosen list's categories, read from SharePoint
            Assert.Contains(MMUtils.GetMapMarkerGroup(_app.ActiveDocument, "Categories", false).Cast<MapMarker>(), m => m.Label == "Red" || m.Label == "News");
        // Import types leave no topic with a stored definition, so the map checks below do not
        // apply to them.
        if (type == SyncDefinitionType.ImportResources || type == SyncDefinitionType.ImportCategories) return;
        var topic = Topics(((Document)_app.ActiveDocument).CentralTopic).First(t => MMTopic.GetTopicAttrVal(t, MMTopic.TopicAttrs.SyncDefinition) != "");
        // Drops every element whose tag starts with "Last", attributes and text included. For
        // example <LastX a="1">v</LastX> becomes "", so values that change after Finish do not
        // break the comparison.
        Func<SyncDefinition, string> withoutDates = d => Regex.Replace(d.ToXml(), "<Last[^>]*>[^<]*</Last[^>]*>", "");
        Assert.Equal(withoutDates(finished), withoutDates(MMUtils.GetSyncDefinition(topic, false)));
        Assert.Contains("Project X", finished.Summary);
    }

    [Fact]
    public void ANameTypedInAPersonFilterSelectsThatPersonsItemsOnly()
    {
        // The name typed here matches the assignee of exactly one task in seed.xml.
        var (finished, part) = FinishWizard("Tasks", f =>
        {
            foreach (var person in All(f).OfType<TelmeTro.Filter_Components.filterUIUser>().Where(p => p.Visible))
            {
                All(person).OfType<RadioButton>().Single(r => r.Name == "rbtnSpecify").Checked = true;
                All(person).OfType<TextBox>().Single().Text = "Bo Berg";
            }
        });

        Assert.Contains("<Predicate Name=\"AssignedTo\" Type=\"User\" Comparison=\"Equals\" Value=\"Bo Berg\"", finished.GetQuery().ToXml());
        Assert.Equal(new[] { "Build the prototype" }, part.get_SubTopics(false).Cast<Topic>().Select(t => t.Text));
    }

    [Fact]
    public void AKeywordSoughtInTheDescriptionSelectsTheTasksWhoseDescriptionHoldsIt()
    {
        var (finished, part) = FinishWizard("Tasks", f =>
        {
            foreach (var keywords in All(f).OfType<TelmeTro.Filter_Components.filterUIKeywordsSimple>().Where(k => k.Visible))
            {
                All(keywords).OfType<TextBox>().Single().Text = "draft";
                // Searching the description rather than the default field yields a Body predicate.
                All(keywords).OfType<ComboBox>().Single(c => c.Name == "cboSearchIn").SelectedItem = "Description";
            }
        });

        Assert.Contains("<Predicate Name=\"Body\"", finished.GetQuery().ToXml());
        Assert.Equal(new[] { "Write the plan" }, part.get_SubTopics(false).Cast<Topic>().Select(t => t.Text));
    }

    [Fact]
    public void AYesNoFilterOfACustomListPartIsShownAgainWhenThePartIsEdited()
    {
        var (finished, part) = FinishWizard("Custom List", f =>
        {
            foreach (var filter in All(f).OfType<TelmeTro.Filter_Components.filterUIDynamic>().Where(d => d.Visible))
            {
                var field = All(filter).OfType<ComboBox>().Single(c => c.Name == "cboField");
                if (field.Text != "Flagged") field.SelectedItem = "Flagged";
                All(filter).OfType<ComboBox>().Single(c => c.Name == "cboValue").Text = "Yes";
            }
        });
        Assert.Contains("<Predicate Name=\"Flagged\" Type=\"Boolean\" Comparison=\"Equals\" Value=\"Yes\"", finished.GetQuery().ToXml());

        string shown = null;
        bool back = false;
        // A second walk, run when the existing part is edited, reads back the value the filter
        // shows.
        Drive(f =>
        {
            if (!(f is frmSyncDefinitionWizard)) return false;
            var filter = All(f).OfType<TelmeTro.Filter_Components.filterUIDynamic>().FirstOrDefault(d => d.Visible);
            // from the review back to the filter, once, outside the driver's tick: a failed load shows its error there
            if (filter == null)
            {
                // BeginInvoke runs the click after this tick returns. If the click ran inside the
                // step, any nested message loop would keep busy set and stop the other steps. back
                // makes sure it is posted only once.
                if (!back) f.BeginInvoke((Action)Button(f, "btnPrevious").PerformClick);
                back = true;
                return false;
            }
            shown = All(filter).OfType<ComboBox>().Single(c => c.Name == "cboValue").Text;
            Button(f, "btnCancel").PerformClick();
            return true;
        });
        ((TopicClass)part).EditBusinessTopic();

        Assert.Equal("Yes", shown);
    }

    [Fact]
    public void AComparisonSetWhileTheFilterIsHiddenIsKept()
    {
        var selector = new TelmeTro.UI_Components.ComparisonSelector();
        // The selector sits in a hidden panel, so it is never shown while its comparison is set
        // and read.
        new Panel { Visible = false }.Controls.Add(selector); // as on a wizard stage not shown
        selector.Initialize(SPUtils.GeneralDataType.Text);
        selector.SelectedComparison = DraraVan.Connectors.Predicate.Comparisons.NotEquals;
        Assert.Equal(DraraVan.Connectors.Predicate.Comparisons.NotEquals, selector.SelectedComparison);
    }

    /// <summary>Walks the entry's wizard over the stand-in's Tasks list, filled at each stage by fill, and waits for the new part's topics.</summary>
    (SyncDefinition, Topic) FinishWizard(string entry, Action<Form> fill)
    {
        var map = (DocumentClass)_app.ActiveDocument;
        map.Selected.Add(map.CentralTopic);
        SyncDefinition finished = null;
        Drive(f =>
        {
            if (!(f is frmSyncDefinitionWizard wizard)) return false;
            Pump(() => false, 1500);
            var tree = All(f).OfType<TreeView>().FirstOrDefault(t => t.Visible);
            if (tree != null && tree.Nodes.Count > 0) tree.Nodes[0].Checked = true;
            // Chooses the Tasks list whether the stage offers it as a radio button or as a list
            // item.
            foreach (var r in All(f).OfType<RadioButton>().Where(r => r.Visible && r.Text == "Tasks")) r.Checked = true;
            foreach (var l in All(f).OfType<ListView>().Where(l => l.Visible && l.SelectedItems.Count == 0))
                foreach (ListViewItem i in l.Items) if (i.Text == "Tasks") i.Selected = i.Checked = true;
            // fill runs on every tick at every stage, so it must do nothing harmful where its
            // controls are absent.
            fill(f);
            Pump(() => false, 1000);
            Button next = Button(f, "btnNext"), finish = Button(f, "btnFinish");
            if (next.Visible && next.Enabled) { next.PerformClick(); return false; }
            if (!finish.Enabled) return false;
            finished = wizard.SyncDef;
            finish.PerformClick();
            return true;
        });
        Command(entry).DoClick();
        Pump(() => finished != null, 60000);
        var part = Topics(map.CentralTopic).First(t => MMTopic.GetTopicAttrVal(t, MMTopic.TopicAttrs.SyncDefinition) != "");
        // Busy marks a part still loading from the server, so both conditions are needed before
        // the subtopics are read.
        Pump(() => TopicVariation.GetVariation(part) != MMUtils.SPMapPartVariation.Busy && part.get_SubTopics(false).Count > 0, 20000);
        return (finished, part);
    }

    [Theory]
    [InlineData(SyncDefinitionType.SharePointList)]
    [InlineData(SyncDefinitionType.ImportResources)]
    public void NextWaitsForASiteAndCancelStoresNothing(SyncDefinitionType type)
    {
        var syncDef = new SyncDefinition(type);
        var states = new List<bool>();
        Drive(f =>
        {
            if (!(f is frmSyncDefinitionWizard)) return false;
            Pump(() => false, 1000);
            // Recorded before a site is checked and again after, so the expected sequence is {
            // false, true }.
            states.Add(Button(f, "btnNext").Enabled);
            All(f).OfType<TreeView>().First().Nodes[0].Checked = true;
            Pump(() => false, 500);
            states.Add(Button(f, "btnNext").Enabled);
            Button(f, "btnCancel").PerformClick();
            return true;
        });
        // EditSyncDefinition returns the wizard's result; Cancel must give DialogResult.Cancel.
        Assert.Equal(DialogResult.Cancel, MMUtils.EditSyncDefinition(syncDef, 0));
        Assert.Equal(new[] { false, true }, states);
    }

    [Fact]
    public void TheSitesStageAddsASiteConnectionForTheUser()
    {
        int roots = 0;
        Drive(f =>
        {
            if (!(f is frmSyncDefinitionWizard)) return false;
            Pump(() => false, 1000);
            // Posted for the same reason as the Previous click: the site dialog must open outside
            // the tick so the next step can fill it.
            f.BeginInvoke((Action)(() => Button(f, "btnAddSite").PerformClick()));
            return true;
        }, f =>
        {
            if (!(f is frmSimpleEditSiteConnection)) return false;
            All(f).OfType<TextBox>().First(t => t.Name == "txtName").Text = "Design";
            All(f).OfType<TextBox>().First(t => t.Name == "txtUrl").Text = Site + "/design";
            Button(f, "btnOK").PerformClick();
            return true;
        }, f =>
        {
            // Waits until the site dialog has closed and the wizard is visible again.
            if (!(f is frmSyncDefinitionWizard) || Application.OpenForms.OfType<frmSimpleEditSiteConnection>().Any(d => d.Visible)) return false;
            Pump(() => false, 1000);
            // Two root nodes, "Project X" and the new "Design" connection.
            roots = All(f).OfType<TreeView>().First().Nodes.Count;
            Button(f, "btnCancel").PerformClick();
            return true;
        });
        MMUtils.EditSyncDefinition(new SyncDefinition(SyncDefinitionType.SharePointList), 0);
        var added = SPSiteConnections.Load(MMUtils.GetSiteConnectionsFilePath()).GetSiteConnectionByUrl(Site + "/design");
        // Removed and stored again before the asserts, so a failing assert does not leave the
        // extra connection behind.
        AppSiteConnections.Connections.Remove(added.Key);
        AppSiteConnections.Store();
        Assert.Equal("Design", added.DisplayName);
        Assert.Equal(2, roots);
    }

    [Fact]
    public void SiteConnectionsAreStoredForTheUserAndFoundByUrlNameOrKey()
    {
        var stored = SPSiteConnections.Load(MMUtils.GetSiteConnectionsFilePath());
        // Upper-casing the URL checks that the lookup ignores case.
        var connection = stored.GetSiteConnectionByUrl(Site.ToUpper());
        Assert.Equal("Project X", connection.DisplayName);
        Assert.Same(connection, stored.GetSiteConnectionByName("Project X"));
        Assert.Same(connection, stored.GetSiteConnection(connection.Key));
        // Adding the same URL with a trailing slash returns the existing connection, not a second
        // one.
        Assert.Same(AppSiteConnections.Connections.GetSiteConnectionByUrl(Site), AppSiteConnections.UIAddConnection("Again", Site + "/"));

        DateTime attempt = new DateTime(2024, 5, 1, 8, 0, 0, DateTimeKind.Utc);
        Assert.True(AppSiteConnections.UpdateLastAttemptDate(Site, attempt));
        // Gives false for a URL with no connection.
        Assert.False(AppSiteConnections.UpdateLastAttemptDate("http://127.0.0.1:18512/sites/none", attempt));
        // Read back from the file and compared in UTC, so the time must have been stored.
        Assert.Equal(attempt, SPSiteConnections.Load(MMUtils.GetSiteConnectionsFilePath()).GetSiteConnectionByUrl(Site).LastConnectionAttempt.ToUniversalTime());
    }

    [Fact]
    public void ATopicWhoseDefinitionCannotBeReadGetsANewOneOfItsMapPartType()
    {
        var topic = ((DocumentClass)_app.ActiveDocument).CentralTopic;
        var syncDef = new SyncDefinition(SyncDefinitionType.Issues);
        syncDef.SiteConnections.AddSiteConnection("Project X", Site, false);
        SyncDefinition.StoreWithTopic(topic, syncDef, true);
        Assert.Equal(syncDef.ToXml(), MMUtils.GetSyncDefinition(topic, false).ToXml());

        // Unreadable XML together with a MapPartType attribute makes GetSyncDefinition build a
        // new, empty definition of that type.
        MMTopic.SetTopicAttrVal(topic, MMTopic.TopicAttrs.SyncDefinition, "<SyncDefinition");
        MMTopic.SetTopicAttrVal(topic, "MapPartType", "Images");
        var read = MMUtils.GetSyncDefinition(topic, false);
        Assert.Equal(SyncDefinitionType.Images, read.SyncDefType);
        Assert.Empty(read.SiteConnections.Items);
    }

    /// <summary>
    /// Returns the topic followed by all its descendants, depth first.
    /// </summary>
    static IEnumerable<Topic> Topics(Topic topic) => new[] { topic }.Concat(topic.AllSubTopics.Cast<Topic>().SelectMany(Topics));

    /// <summary>
    /// Only the caption's first line, before '\n', is compared with the entry text.
    /// </summary>
    CommandClass Command(string entry) => _app.AllCommands.Items.First(c => c.Caption.Split('\n')[0] == entry);


    /// <summary>Hands each open form to the steps in turn; after 60 s every form is closed so no dialog waits forever.</summary>
    static void Drive(params Func<Form, bool>[] steps)
    {
        // Index of the step now waiting; it advances when any visible form makes that step return
        // true.
        int next = 0;
        bool busy = false;
        DateTime end = DateTime.Now.AddSeconds(60);
        var timer = new System.Windows.Forms.Timer { Interval = 200 };
        timer.Tick += (s, e) =>
        {
            // Steps call Pump, so a tick can arrive while a step is still running; this guard
            // stops a second, nested run.
            if (busy) return;
            var forms = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray();
            // After the last step, or once 60 s have passed, each tick closes the visible forms;
            // the timer is disposed only when none remain.
            if (next == steps.Length || DateTime.Now > end)
            {
                foreach (var f in forms) f.Close();
                if (forms.Length == 0) timer.Dispose();
                return;
            }
            busy = true;
            // Any stops at the first form the step accepts, so a step acts on at most one form per
            // tick.
            try { if (forms.Any(f => steps[next](f))) next++; }
            finally { busy = false; }
        };
        timer.Start();
    }
}
