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

    void Click(string entry) => _app.AllCommands.Items.First(c => c.Caption.Split('\n')[0] == entry).DoClick();
}
