/*
 * Tests the add-in's start, its ribbon entries and the licence check inside an in-process host
 * ApplicationClass. The class also holds the helpers the other test classes import through using
 * static. Connect and ConnectBehindLicence start the add-in, and Pump keeps the message loop
 * running. Click, Button and All reach controls inside forms, Lists calls the SOAP Lists service,
 * and Drive answers dialogs from a timer. Each test deletes the add-in's registry settings before
 * and after running, so the licence and reminder state starts empty. Tests share process-wide
 * state such as MMAppContext.Instance, site connections and open forms, which is why parallel runs
 * are turned off for the assembly.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Threading;
using System.Windows.Forms;
using Elnerex.MindManager.Host;
using Elnerex.MindManager.Interop;
using Microsoft.Win32;
using TelmeTro;
using TelmeTro.MMActivation;
using Xunit;
using Application = System.Windows.Forms.Application;
using Control = System.Windows.Forms.Control;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>The start, the ribbon and the licence check of TelmeTro, in the host stand-in.</summary>
public class StartTests : IDisposable
{
    /// <summary>
    /// The registry key that AddInLicensing and AddInActivator are given. Deleting it resets the
    /// stored key and the reminder choice.
    /// </summary>
    const string SettingsRegPath = @"Software\Elnerex\MindManager\9\AddIns\Elnerex.TelmeTro.2";
    /// <summary>
    /// Captions of the SharePoint menu's entries in their ribbon order; the first test compares
    /// them in this order.
    /// </summary>
    static readonly string[] Entries =
    {
        "Send to SharePoint", "Documents", "Images", "List", "Custom List", "Calendar", "Tasks", "Issues", "Search", "Site Explorer",
        "New SharePoint Folder", "New SharePoint Item", "New Dashboard", "Refresh Selected", "Refresh All", "Import Resources", "Import Categories", "Help", "About",
    };
    readonly ApplicationClass _app = new ApplicationClass(MmEdition.mmEdition17Enterprise);
    readonly Control _hostWindow = new Control();

    /// <summary>A map open in an Enterprise host; the window gives the add-in's workers the host's thread, as the runner does.</summary>
    public StartTests()
    {
        SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        _hostWindow.CreateControl();
        _app.hWnd = _hostWindow.Handle.ToInt32();
        _app.Documents.Add(true);
        // The false argument makes the delete succeed quietly when the key does not exist.
        Registry.CurrentUser.DeleteSubKeyTree(SettingsRegPath, false);
    }

    public void Dispose()
    {
        Registry.CurrentUser.DeleteSubKeyTree(SettingsRegPath, false);
        _hostWindow.Dispose();
    }

    [Fact]
    public void ConnectPutsTheSharePointMenuWithAllItsEntriesOnTheEnterpriseRibbonOnly()
    {
        var addIn = Connect(_app, false);
        var buttons = _app.RibbonTabs.Items.SelectMany(t => t.Items).SelectMany(g => g.Controls.Items).Where(c => c.Caption == "SharePoint").ToList();
        Assert.Equal(2, buttons.Count);
        // Only sub-controls bound to a command are compared; their captions must equal Entries, in
        // the same order.
        Assert.Equal(Entries, buttons[0].SubControls.Items.Where(c => c.Command != null).Select(c => c.Caption));
        buttons[0].Command.DoUpdateState(out _, out _);
        Assert.True(buttons[0].Command.VisibleInRibbon);
        AddIns.Disconnect(addIn);

        // The parameterless ApplicationClass is used as the non-Enterprise host, where the
        // SharePoint command must stay hidden from the ribbon.
        var professional = new ApplicationClass();
        professional.Documents.Add(true);
        addIn = AddIns.Connect(professional, typeof(TelmeTro.Connect).Assembly);
        Pump(() => false, 2000);
        var command = professional.AllCommands.Items.First(c => c.Caption == "SharePoint");
        command.DoUpdateState(out _, out _);
        Assert.False(command.VisibleInRibbon);
        AddIns.Disconnect(addIn);
    }

    [Fact]
    public void WithNoKeyTheCheckSaysTheTrialExpiredAndEveryCommandStaysDisabled()
    {
        string message = null;
        // The step handles only the expiry dialog. It records the label text, chooses the last
        // radio button, types a key and presses OK, and returns true so Drive moves past it.
        Drive(f =>
        {
            if (!(f is TrialExpiredForm)) return false;
            message = All(f).OfType<Label>().First().Text;
            All(f).OfType<RadioButton>().Last().Checked = true;
            All(f).OfType<TextBox>().Single().Text = "ABCD-1234-EFGH-5678";
            Click(f, "OK");
            return true;
        });
        // Reminders are turned on, so the connect-time check shows the expiry dialog that the step
        // above answers.
        var addIn = Connect(_app, true);

        Assert.Contains("expired", message);
        Assert.False(MMAppContext.Instance.AddInEnabled);
        // Clears the host's own expiry flag, so the disabled state checked below comes from the
        // add-in's failed check.
        _app.ProductExpired = false;
        foreach (var command in _app.AllCommands.Items.Where(c => c.Caption == "SharePoint" || Entries.Contains(c.Caption.Split('\n')[0])))
        {
            command.DoUpdateState(out bool enabled, out _);
            Assert.False(enabled, command.Caption);
        }
        AddIns.Disconnect(addIn);
    }

    [Fact]
    public void BehindTheCheckEachEntryReachesItsHandler()
    {
        var addIn = Connect(_app, false);
        // Forces the add-in on and the host unexpired, instead of passing a real check.
        MMAppContext.Instance.AddInEnabled = true;
        _app.ProductExpired = false;
        var map = (DocumentClass)_app.ActiveDocument;
        map.Selected.Add(map.CentralTopic);
        var opened = new List<string>();
        var watcher = new System.Windows.Forms.Timer { Interval = 100 };
        // Every 100 ms, each visible form is recorded and closed, so each entry's dialog or wizard
        // is seen and dismissed.
        watcher.Tick += (s, e) => { foreach (var f in Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray()) { opened.Add(f.GetType().Name); f.Close(); } };
        watcher.Start();
        // The refresh entries need a map part to show their work: the map part tests take them.
        foreach (string entry in Entries.Where(e => !e.StartsWith("Refresh")))
        {
            var command = _app.AllCommands.Items.First(c => c.Caption.Split('\n')[0] == entry);
            command.DoUpdateState(out bool enabled, out _);
            Assert.True(enabled, entry);
            int maps = _app.Documents.Count;
            opened.Clear();
            command.DoClick();
            Pump(() => false, 1000);

            if (entry == "Help") Assert.Equal(398398, _app.HelpShown);
            else if (entry == "New Dashboard") Assert.True(opened.Contains("frmSyncDefinitionWizard") && _app.Documents.Count == maps, entry); // its wizard, closed: the new map goes
            else if (entry == "About") Assert.Contains("frmAbout", opened);
            else Assert.True(opened.Any(name => name != "MessageBoxForm"), entry + ": " + string.Join(", ", opened));
        }
        watcher.Dispose();
        AddIns.Disconnect(addIn);
    }

    [Fact]
    public void TheTrialFollowsTheHostAndNoKeyIsAccepted()
    {
        var activator = new AddInActivator(_app, MmLicense.mmLicensePublish, "TelmeTro", "", SettingsRegPath, "");
        // With the host still reporting an expired trial, the check fails with TrialExpired. When
        // the host's flag is cleared, the same activator passes in TrialMode.
        Assert.False(activator.CheckStatus(true));
        Assert.Equal(AddInLicensing.AddInActivationStatus.TrialExpired, activator.ActivationStatus);

        _app.TrialExpired = false;
        Assert.True(activator.CheckStatus(true));
        Assert.Equal(AddInLicensing.AddInActivationStatus.TrialMode, activator.ActivationStatus);

        var licensing = new AddInLicensing(SettingsRegPath, "", _app, MmLicense.mmLicensePublish, "");
        licensing.LicenseKey = "ABCD-1234-EFGH-5678";
        // A key of this form is rejected both by the licensing object and by the activator.
        Assert.False(licensing.HasValidLicenseKey);
        Assert.False(activator.HasValidLicenseKey());
    }

    [Fact]
    public void DontRemindMeEndsTheExpiryDialogAndCancelKeepsNoKey()
    {
        var activator = new AddInActivator(_app, MmLicense.mmLicensePublish, "TelmeTro", "", SettingsRegPath, "");
        // The first step chooses the last radio button, types a key and cancels. The second ticks
        // the dialog's check box and presses OK. The two CheckStatus calls below show one dialog
        // each.
        Drive(f =>
        {
            if (!(f is TrialExpiredForm)) return false;
            All(f).OfType<RadioButton>().Last().Checked = true;
            All(f).OfType<TextBox>().Single().Text = "typed";
            Click(f, "Cancel");
            return true;
        }, f =>
        {
            if (!(f is TrialExpiredForm)) return false;
            All(f).OfType<CheckBox>().Single().Checked = true;
            Click(f, "OK");
            return true;
        });
        Assert.False(activator.CheckStatus(false));
        Assert.False(activator.CheckStatus(false));
        var licensing = new AddInLicensing(SettingsRegPath, "", _app, MmLicense.mmLicensePublish, "");
        // The cancelled key is never stored, and the ticked check box turned reminders off.
        Assert.Equal("", licensing.LicenseKey);
        Assert.False(activator.RemindAboutTrialExpiration);

        int formsShown = 0;
        // This step counts and closes every form but never returns true, so any dialog from the
        // third check would be counted; zero means none opened.
        Drive(f => { formsShown++; f.Close(); return false; });
        Assert.False(activator.CheckStatus(false));
        Pump(() => false, 300);
        Assert.Equal(0, formsShown);
    }

    [Fact]
    public void EnableOnErrorDoesNotOpenTheAddInForALicensingThatCannotAnswer()
    {
        // A null host makes the licensing unable to answer. The check still fails with
        // TrialExpired even with EnableOnError set.
        var activator = new AddInActivator(null, MmLicense.mmLicensePublish, "TelmeTro", "", SettingsRegPath, "") { EnableOnError = true };
        Assert.False(activator.CheckStatus(true));
        Assert.Equal(AddInLicensing.AddInActivationStatus.TrialExpired, activator.ActivationStatus);
    }

    /// <summary>Connects the add-in and waits for its licence check; reminders of the expired trial are off unless asked for.</summary>
    static Extensibility.IDTExtensibility2 Connect(ApplicationClass app, bool remind)
    {
        // A separate AddInLicensing on the same registry key stores the reminder choice before the
        // add-in's own check reads it.
        new AddInLicensing(SettingsRegPath, "", app, MmLicense.mmLicensePublish, "").RemindAboutTrialExpiration = remind;
        var addIn = AddIns.Connect(app, typeof(TelmeTro.Connect).Assembly);
        // The licence check runs after connecting, so the loop is pumped for 2 s to let it finish.
        Pump(() => false, 2000);
        return addIn;
    }

    /// <summary>Connects the add-in and passes the licence check by the test's own call, as a fresh start: no dialog open, an empty cache and none of another test's site connections.</summary>
    internal static Extensibility.IDTExtensibility2 ConnectBehindLicence(ApplicationClass app)
    {
        var addIn = Connect(app, false);
        // Closes any dialog the check left open, then forces the add-in enabled and both host
        // expiry flags off.
        foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) f.Close();
        MMAppContext.Instance.AddInEnabled = true;
        app.ProductExpired = false;
        app.TrialExpired = false;
        MMAppContext.Instance.SPCache = new TelmeTro.Data.SPCache();
        // Callers add their own site connection only after this clear.
        TelmeTro.SiteConnections.AppSiteConnections.Connections.Clear();
        return addIn;
    }

    /// <summary>
    /// Runs the message loop about every 20 ms until done returns true or the time runs out. It
    /// never fails on a timeout, so callers assert afterwards; with a done that always returns
    /// false it just pumps for the full time.
    /// </summary>
    internal static void Pump(Func<bool> done, int milliseconds)
    {
        DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
        while (!done() && DateTime.Now < end)
        {
            Application.DoEvents();
            Thread.Sleep(20);
        }
    }

    /// <summary>
    /// Matches a button by its Name or its Text; First throws if no button matches.
    /// </summary>
    internal static void Click(Form form, string text) => All(form).OfType<Button>().First(b => b.Name == text || b.Text == text).PerformClick();

    /// <summary>
    /// Matches by Name only and searches nested controls through All.
    /// </summary>
    internal static Button Button(Control form, string name) => All(form).OfType<Button>().First(b => b.Name == name);

    /// <summary>Calls an operation of the stand-in's Lists service, as another SharePoint client would.</summary>
    internal static string Lists(string site, string operation, string list, string batch = null)
    {
        using (var client = new WebClient())
        {
            client.Headers["Content-Type"] = "text/xml";
            // Builds a SOAP envelope with listName and an updates Batch and posts it to the site's
            // lists.asmx. A null batch concatenates as an empty Batch, which is what the read-only
            // GetListItems calls send.
            return client.UploadString(site + "/_vti_bin/lists.asmx", "<s:Envelope xmlns:s=\"http://schemas.xmlsoap.org/soap/envelope/\"><s:Body><" + operation +
                " xmlns=\"http://schemas.microsoft.com/sharepoint/soap/\"><listName>" + list + "</listName><updates><Batch>" + batch + "</Batch></updates></" + operation + "></s:Body></s:Envelope>");
        }
    }

    /// <summary>
    /// Yields every descendant depth-first, each control followed by its own children; the root
    /// itself is not included.
    /// </summary>
    internal static IEnumerable<Control> All(Control control) => control.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));

    /// <summary>Hands each open form to the steps in turn, as a user would; after 30 s every form is closed so no dialog waits forever.</summary>
    static void Drive(params Func<Form, bool>[] steps)
    {
        // Index of the step now waiting for a form. A step returning true for any visible form
        // moves to the next one.
        int next = 0;
        DateTime end = DateTime.Now.AddSeconds(30);
        var timer = new System.Windows.Forms.Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            var forms = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToArray();
            // Once every step is done, or 30 s have passed, each tick closes the visible forms,
            // and the timer disposes itself on the first tick that finds none.
            if (next == steps.Length || DateTime.Now > end)
            {
                foreach (var f in forms) f.Close();
                if (forms.Length == 0) timer.Dispose();
                return;
            }
            // Any stops at the first form a step accepts, so a step acts at most once per tick.
            if (forms.Any(f => steps[next](f))) next++;
        };
        timer.Start();
    }
}
