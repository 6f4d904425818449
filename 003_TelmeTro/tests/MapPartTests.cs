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

    public MapPartTests()
    {
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        _hostWindow.CreateControl();
        _app.hWnd = _hostWindow.Handle.ToInt32();
        _map = (DocumentClass)_app.Documents.Add(true);
        _server.Start(18513);
        new TelmeTro.MMActivation.AddInLicensing(@"Software\Elnerex\MindManager\9\AddIns\Elnerex.TelmeTro.2", "", _app, MmLicense.mmLicensePublish, "").RemindAboutTrialExpiration = false;
        _addIn = AddIns.Connect(_app, typeof(TelmeTro.Connect).Assembly);
        Pump(() => false, 2000);
        foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) f.Close();
        MMAppContext.Instance.AddInEnabled = true;
        _app.ProductExpired = false;
        _app.TrialExpired = false;
        _map.Selected.Add(_map.CentralTopic);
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
        timer.Tick += (s, e) => { foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray()) { opened.Add(f.GetType().Name); f.Close(); } };
        timer.Start();
        Click("List");
        Pump(() => false, 2000);
        timer.Dispose();
        Assert.Contains("frmSyncDefinitionWizard", opened);
        Assert.Equal(0, _map.CentralTopic.get_SubTopics(false).Count);
    }

    [Fact]
    public void AListPartFollowsTheStandInOnEachRefresh()
    {
        AppSiteConnections.Connections.Clear();
        var connection = AppSiteConnections.UIAddConnection("Project X", Site);
        var part = _map.CentralTopic.AddSubTopic("Tasks");
        var def = new SyncDefinition(SyncDefinitionType.SharePointList);
        def.SiteConnections.AddSiteConnection(connection);
        def.ObjectTypes.Add(DraraVan.Connectors.List.ListTypes.Tasks);
        def.SiteListViews.Add(new SPSiteListView(connection, TasksID, "{5C0B7A20-0000-4000-8000-000000000001}"));
        SyncDefinition.StoreWithTopic(part, def, true);
        part.BusinessTopic.BusinessTypeUri = SPConnectorBusinessTopic.GetSPAIBusinessTopicUri();
        Refresh(part);
        Assert.Equal(new[] { "Write the plan", "Build the prototype", "Review the prototype" }, Texts(part));

        Soap("<UpdateListItems xmlns=\"http://schemas.microsoft.com/sharepoint/soap/\"><listName>Tasks</listName><updates><Batch>" +
            "<Method ID=\"1\" Cmd=\"New\"><Field Name=\"Title\">Ship it</Field></Method>" +
            "<Method ID=\"2\" Cmd=\"Update\"><Field Name=\"ID\">2</Field><Field Name=\"Title\">Build the model</Field></Method>" +
            "<Method ID=\"3\" Cmd=\"Delete\"><Field Name=\"ID\">3</Field></Method></Batch></updates></UpdateListItems>");
        Refresh(part);
        Assert.Equal(new[] { "Write the plan", "Build the model", "Ship it" }, Texts(part));
        var ctx = SynchronizationContext.Current;
    }

    const string Site = "http://127.0.0.1:18513/sites/x";
    const string TasksID = "{8A1E2F10-0000-4000-8000-000000000107}";

    static string[] Texts(Topic t) => t.get_SubTopics(false).Cast<Topic>().Select(s => s.Text).ToArray();

    static void Refresh(Topic part)
    {
        // the host's thread, as in the runner: xunit's own context would wait at the test's end for DraraVan's operations, which are never completed
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        TelmeTro.Commands.SyncManager.Instance.RefreshMapPart(part, true);
        Pump(() => State(part) != MMUtils.SPMapPartVariation.Busy, 15000);
    }

    static MMUtils.SPMapPartVariation State(Topic t) => TelmeTro.MMHelpers.TopicVariation.GetVariationFromUri(t.BusinessTopic.BusinessTypeUri, t.BusinessTopic.BusinessTypeVariationUri);

    static string Soap(string call)
    {
        using (var client = new System.Net.WebClient())
        {
            client.Headers["Content-Type"] = "text/xml";
            return client.UploadString(Site + "/_vti_bin/lists.asmx", "<s:Envelope xmlns:s=\"http://schemas.xmlsoap.org/soap/envelope/\"><s:Body>" + call + "</s:Body></s:Envelope>");
        }
    }

    void Click(string entry) => _app.AllCommands.Items.First(c => c.Caption.Split('\n')[0] == entry).DoClick();
}
