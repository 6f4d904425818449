/*
 * Each test gets a fresh host with one new document and the add-in connected; Dispose disconnects
 * it and deletes every folder the test made. Tests act on the add-in only through its commands,
 * looked up by name, and through topic calls such as Refresh. The dialogs a command opens are
 * answered by Ui.Answer, which applies queued steps to each new visible form from a timer running
 * in the dialogs' own message loop. Folders come from MakeFolder, under the temp path or under
 * WEBDAV_ROOT, and Url turns a WEBDAV_ROOT folder into its address under WEBDAV_URL.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Elnerex.MindManager.Host;
using Elnerex.MindManager.Interop;
using Elnerex.WebDAVFileExplorer;
using Extensibility;
using Xunit;

namespace Elnerex.WebDAVFileExplorer.Tests
{
    /// <summary>
    /// The add-in as the host starts it: File Explorer topics for a local folder and for a folder
    /// of the WebDAV server that .ci/run starts (WEBDAV_ROOT is served at WEBDAV_URL).
    /// </summary>
    public class FileExplorerTests : IDisposable
    {
        /// <summary>
        /// Namespace of the attributes the add-in keeps on its topics; the tests read "Type" from
        /// it and set "FEMapPart" in it.
        /// </summary>
        const string FEBT = "http://elnerex.com/2007/WebDAV/FileExplorer";
        /// <summary>
        /// Business type URIs: looked up with BusinessTypes.Find and compared with each topic's
        /// BusinessTypeUri.
        /// </summary>
        const string FolderUri = "http://elnerex.com/2007/WebDAV/FileExplorer/Folder";
        const string FileUri = "http://elnerex.com/2007/WebDAV/FileExplorer/File";

        /// <summary>
        /// xUnit builds a new instance of the class for every test, so no host, document or add-in
        /// is shared between tests.
        /// </summary>
        readonly ApplicationClass app = new ApplicationClass();
        readonly IDTExtensibility2 addIn;
        readonly DocumentClass doc;
        readonly TopicClass central;
        /// <summary>
        /// Every folder MakeFolder created; Dispose deletes them recursively, and xUnit calls
        /// Dispose after a failing test too.
        /// </summary>
        readonly List<string> dirs = new List<string>();

        public FileExplorerTests()
        {
            // The document is added before the add-in connects, so ActiveDocument and CentralTopic
            // below return it.
            app.Documents.Add(true);
            addIn = AddIns.Connect(app, typeof(Connect).Assembly);
            doc = (DocumentClass)app.ActiveDocument;
            central = (TopicClass)doc.CentralTopic;
        }

        public void Dispose()
        {
            AddIns.Disconnect(addIn);
            foreach (string dir in dirs) Directory.Delete(dir, true);
        }

        /// <summary>
        /// Single throws when no command, or more than one, has the name, so a missing or doubled
        /// registration fails the test here.
        /// </summary>
        CommandClass Command(string name) => app.AllCommands.Items.Single(c => c.Name == name);

        static object Property(Topic topic, string name) => topic.DataContainer.CustomProperties.GetCustomPropertyValue(name);

        /// <summary>
        /// Single requires exactly one child with that text among the direct subtopics.
        /// </summary>
        static TopicClass Child(TopicClass topic, string text) => Kids(topic).Single(t => t.Text == text);

        /// <summary>
        /// A fresh list on every call, so counts taken before and after an action can be compared.
        /// </summary>
        static List<TopicClass> Kids(Topic topic) => topic.get_SubTopics().Cast<TopicClass>().ToList();

        /// <summary>A folder with a subfolder "sub" and a file "a.txt" of 5 bytes; local, or under the WebDAV server's folder.</summary>
        string MakeFolder(bool webdav)
        {
            // A WebDAV folder has to sit under WEBDAV_ROOT to be served; a local one goes in the
            // temp path.
            string root = webdav ? Environment.GetEnvironmentVariable("WEBDAV_ROOT") : Path.GetTempPath();
            Assert.False(string.IsNullOrEmpty(root), "WEBDAV_ROOT/WEBDAV_URL unset: start the WebDAV server as .ci/run does");
            // The name is "fe " plus the first 8 characters of a dash-free Guid, for example "fe
            // 1a2b3c4d"; each call gets a new name, and the space has to be escaped in Url.
            string dir = Path.Combine(root, "fe " + Guid.NewGuid().ToString("N").Substring(0, 8));
            Directory.CreateDirectory(Path.Combine(dir, "sub"));
            // "hello" written as UTF-8 without a byte order mark is 5 bytes, which is where the "5
            // Bytes" size in the asserts comes from.
            File.WriteAllText(Path.Combine(dir, "a.txt"), "hello");
            dirs.Add(dir);
            return dir;
        }

        /// <summary>
        /// Only the folder's last segment is escaped and appended: "fe 1a2b3c4d" becomes WEBDAV_URL
        /// + "fe%201a2b3c4d/", so WEBDAV_URL has to end with a slash.
        /// </summary>
        static string Url(string dir) => Environment.GetEnvironmentVariable("WEBDAV_URL") + Uri.EscapeDataString(Path.GetFileName(dir)) + "/";

        /// <summary>Clicks the insert command under the parent and answers the folder dialog with the address.</summary>
        TopicClass Insert(TopicClass parent, string address, params Action<Form>[] more)
        {
            // The command works on the selected topic, so the parent is selected first.
            doc.Selected.Set(parent);
            // The child count taken before the click tells whether a topic was added; with none
            // added, Insert returns null.
            int count = Kids(parent).Count;
            // The typed address answers the first dialog; any further steps answer the dialogs
            // that follow, in order.
            Ui.Answer(() => Command("SelectFolder").DoClick(), new[] { Ui.Type(address) }.Concat(more).ToArray());
            return Kids(parent).Count > count ? Kids(parent).Last() : null;
        }

        [Fact]
        public void StartRegistersTheBusinessTypesAndCommandsAndDisconnectRemovesThem()
        {
            BusinessTypeClass folder = app.BusinessTypes.Find(FolderUri), file = app.BusinessTypes.Find(FileUri);
            // Assert.Equal compares sequences, so the property order is checked as well as the
            // names.
            Assert.Equal(new[] { "foldername", "datecreated", "datemodified", "url" }, folder.Properties.Items.Select(p => p.Name));
            Assert.Equal(new[] { "filename", "datecreated", "datemodified", "url", "size" }, file.Properties.Items.Select(p => p.Name));
            Assert.All(folder.Properties.Items.Concat(file.Properties.Items), p => Assert.True(p.ReadOnly && p.Basic));
            Assert.Equal(MmDataContainerType.mmDataContainerTypeCustomProperties, file.DataContainerType);
            // Backslashes become slashes so that the existence check works where '/' is the
            // separator.
            Assert.True(File.Exists(folder.IconPath.Replace('\\', '/')));
            Assert.True(File.Exists(file.VariationIcons["elnerex.com/2007/WebDAV/FileExplorer/FileVariation"].Replace('\\', '/')));
            var controls = app.RibbonTabs.Items[0].Items.Single().Controls.Items;
            Assert.Equal(3, controls.Count);

            // controls still points at the live collection taken before the disconnect, so both
            // emptiness checks see what Disconnect removed.
            AddIns.Disconnect(addIn);
            Assert.Empty(app.BusinessTypes.Items);
            Assert.Empty(controls);
        }

        [Fact]
        public void InsertLocalFolderAddsItsFoldersAndFilesWithProperties()
        {
            string dir = MakeFolder(false);
            TopicClass topic = Insert(central, dir);

            Assert.Equal(Path.GetFileName(dir), topic.Text);
            Assert.Equal(FolderUri, topic.BusinessTopic.BusinessTypeUri);
            Assert.Equal(dir, topic.Hyperlink.Address);
            Assert.Equal(dir, Property(topic, "url"));
            Assert.Equal("FileSystem", topic.GetAttributes(FEBT).GetAttributeValue("Type"));
            // The order is asserted exactly here: the folder comes before the file for a local
            // folder.
            Assert.Equal(new[] { "sub", "a.txt" }, Kids(topic).Select(t => t.Text));

            TopicClass sub = Child(topic, "sub"), file = Child(topic, "a.txt");
            Assert.Equal(FolderUri, sub.BusinessTopic.BusinessTypeUri);
            Assert.Equal("sub", Property(sub, "foldername"));
            Assert.Equal(FileUri, file.BusinessTopic.BusinessTypeUri);
            Assert.Equal("a.txt", Property(file, "filename"));
            Assert.Equal("5 Bytes", Property(file, "size"));
            DateTime modified = File.GetLastWriteTime(Path.Combine(dir, "a.txt"));
            // The date is expected as the local last write time, short date and short time joined
            // by a space.
            Assert.Equal(modified.ToShortDateString() + " " + modified.ToShortTimeString(), Property(file, "datemodified"));
            Assert.Equal(Path.Combine(dir, "a.txt"), file.Hyperlink.Address);
            // A local file topic has no variation; a WebDAV file topic gets the FileVariation one
            // (see the WebDAV test).
            Assert.Equal("", file.BusinessTopic.BusinessTypeVariationUri);
            Assert.Contains("ReadOnly=\"true\"", file.Xml);
        }

        [Fact]
        public void CancelledFolderDialogDeletesTheTopic()
        {
            doc.Selected.Set(central);
            // One dialog, cancelled; nothing is left under the central topic.
            var captions = Ui.Answer(() => Command("SelectFolder").DoClick(), f => ((Button)f.CancelButton).PerformClick());
            Assert.Single(captions);
            Assert.Empty(Kids(central));
        }

        [Fact]
        public void InsertWebDAVFolderAddsItsEntriesAndAChildTopicMayTakeTheParentsFolder()
        {
            string dir = MakeFolder(true);
            TopicClass topic = Insert(central, Url(dir));

            Assert.Equal(Path.GetFileName(dir), topic.Text);
            Assert.Equal("WebDAV", topic.GetAttributes(FEBT).GetAttributeValue("Type"));
            // The order of WebDAV entries is not fixed, so the texts are sorted before comparing.
            Assert.Equal(new[] { "a.txt", "sub" }, Kids(topic).Select(t => t.Text).OrderBy(t => t));
            TopicClass file = Child(topic, "a.txt");
            Assert.Equal("5 Bytes", Property(file, "size"));
            Assert.Equal(Url(dir) + "a.txt", Property(file, "url"));
            Assert.Equal("elnerex.com/2007/WebDAV/FileExplorer/FileVariation", file.BusinessTopic.BusinessTypeVariationUri);
            Assert.Equal(FolderUri, Child(topic, "sub").BusinessTopic.BusinessTypeUri);

            // A new File Explorer topic under a WebDAV folder topic: "Yes" takes the parent's folder, no dialog.
            doc.Selected.Set(topic);
            // The only form is the question answered "Yes"; the folder dialog never opens, and the
            // new topic, added last, lists the same entries.
            var captions = Ui.Answer(() => Command("SelectFolder").DoClick(), Ui.Click("Yes"));
            Assert.Equal(new[] { "Elnerex File Explorer" }, captions);
            Assert.Equal(new[] { "a.txt", "sub" }, Kids(Kids(topic).Last()).Select(t => t.Text).OrderBy(t => t));
        }

        [Fact]
        public void MissingWebDAVFolderShowsTheErrorAndDeletesTheTopic()
        {
            string dir = MakeFolder(true);
            doc.Selected.Set(central);
            // The folder dialog gets the address of a folder that does not exist; the second form,
            // an "Error" message box, is answered OK.
            var captions = Ui.Answer(() => Command("SelectFolder").DoClick(), Ui.Type(Url(dir) + "missing/"), Ui.Click("OK"));
            Assert.Equal("Error", captions[1]);
            Assert.Empty(Kids(central));
        }

        /// <summary>Changes the folder on disk, refreshes the folder topic and then a file topic.</summary>
        void RefreshFollowsChanges(string dir, TopicClass topic)
        {
            // A plain topic the user added; the refresh below has to keep it alongside the
            // folder's entries.
            topic.AddSubTopic("my note");
            File.Delete(Path.Combine(dir, "a.txt"));
            File.WriteAllText(Path.Combine(dir, "b.txt"), "hi");
            topic.Refresh();
            Assert.Equal(new[] { "b.txt", "my note", "sub" }, Kids(topic).Select(t => t.Text).OrderBy(t => t));

            TopicClass file = Child(topic, "b.txt");
            // "hi" is 2 bytes.
            Assert.Equal("2 Bytes", Property(file, "size"));
            // 1536 bytes / 1024 = 1.5, shown as "1.5 KB".
            File.WriteAllText(Path.Combine(dir, "b.txt"), new string('x', 1536));
            file.Refresh();
            Assert.Equal("1.5 KB", Property(file, "size"));
        }

        [Fact]
        public void RefreshLocalFolderAndFile()
        {
            string dir = MakeFolder(false);
            TopicClass topic = Insert(central, dir);
            RefreshFollowsChanges(dir, topic);

            // A file topic whose link and url are relative to My Maps refreshes from that file.
            string name = Path.GetFileName(dir) + ".txt", myMaps = app.GetPath(MmDirectory.mmDirectoryMyMaps);
            // The GetPath result is joined without a separator, so the name is placed directly in
            // My Maps.
            File.WriteAllText(myMaps + name, "hello");
            TopicClass file = Child(topic, "b.txt");
            file.CreateHyperlink(name);
            file.DataContainer.CustomProperties.SetCustomPropertyValue("url", name);
            file.Refresh();
            // The file is removed before the assert, so the asserted size ("5 Bytes" from "hello",
            // not 1536 bytes) must come from the refresh.
            File.Delete(myMaps + name);
            Assert.Equal("5 Bytes", Property(file, "size"));
        }

        [Fact]
        public void RefreshWebDAVFolderAndFile()
        {
            string dir = MakeFolder(true);
            RefreshFollowsChanges(dir, Insert(central, Url(dir)));
        }

        [Fact]
        public void RefreshKeepsFileExplorerTopicsInsertedUnderTheFolderTopic()
        {
            string dir = MakeFolder(false), davDir = MakeFolder(true);
            // A WebDAV folder topic under a local one; the "Yes" click below adds a third topic
            // under the WebDAV one, with the same folder.
            TopicClass topic = Insert(central, dir), dav = Insert(topic, Url(davDir));
            doc.Selected.Set(dav);
            Ui.Answer(() => Command("SelectFolder").DoClick(), Ui.Click("Yes"));
            File.Delete(Path.Combine(dir, "a.txt"));
            File.Delete(Path.Combine(davDir, "a.txt"));
            topic.Refresh();
            dav.Refresh();
            // After the refresh, a.txt is gone and the nested File Explorer topic is still the
            // last child.
            Assert.Equal(new[] { "sub", dav.Text }, Kids(topic).Select(t => t.Text));
            // The nested topic carries the same folder name as dav, hence dav.Text among its
            // parent's children.
            Assert.Equal(new[] { dav.Text, "sub" }, Kids(dav).Select(t => t.Text).OrderBy(t => t));
        }

        [Fact]
        public void RefreshCommandRefreshesOnlyPendingFolderTopics()
        {
            string pendingDir = MakeFolder(false), otherDir = MakeFolder(false);
            TopicClass pending = Insert(central, pendingDir), other = Insert(central, otherDir);
            // Only the topic marked "Y" should pick up the new file when the Refresh command runs.
            pending.GetAttributes(FEBT).SetAttributeValue("FEMapPart", "Y");
            File.WriteAllText(Path.Combine(pendingDir, "new.txt"), "");
            File.WriteAllText(Path.Combine(otherDir, "new.txt"), "");

            Command("Refresh").DoClick();
            Assert.Contains("new.txt", Kids(pending).Select(t => t.Text));
            Assert.DoesNotContain("new.txt", Kids(other).Select(t => t.Text));
        }

        [Fact]
        public void DetachRemovesTheFileExplorerMarks()
        {
            TopicClass file = Child(Insert(central, MakeFolder(false)), "a.txt");
            doc.Selected.Set(file);
            Command("Detach").DoClick();
            // Detach removes the whole attribute namespace from the topic.
            Assert.False(file.get_HasAttributesNamespace(FEBT));

            // With no map open, Detach is off.
            doc.Close();
            // With the document closed, the command reports itself disabled.
            Command("Detach").DoUpdateState(out bool enabled, out bool _);
            Assert.False(enabled);
        }
    }

    /// <summary>Answers the dialogs that an action opens, in order, from a timer of the dialogs' own message loop.</summary>
    static class Ui
    {
        /// <summary>
        /// The action runs on the calling thread and blocks while its modal dialogs pump their
        /// message loop; that loop is what fires this Windows Forms timer.
        /// </summary>
        public static List<string> Answer(Action action, params Action<Form>[] steps)
        {
            var queue = new Queue<Action<Form>>(steps);
            var captions = new List<string>();
            var seen = new Dictionary<Form, int>();
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    // Visible open forms in opening order, so LastOrDefault below picks the newest
                    // one not yet answered.
                    var open = System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList();
                    // Each tick counts up every answered form that is still open; past 30 ticks
                    // (about 3 seconds) it is closed, so a step that leaves its dialog open cannot
                    // hang the test.
                    foreach (Form stuck in open.Where(f => seen.ContainsKey(f) && ++seen[f] > 30)) stuck.Close();
                    Form form = open.LastOrDefault(f => !seen.ContainsKey(f));
                    if (form == null) return;
                    // Recording the form keeps it from being answered twice.
                    seen[form] = 0;
                    captions.Add(form.Text);
                    // Dialogs beyond the given steps are closed unanswered, and their captions
                    // still go into the list.
                    if (queue.Count > 0) queue.Dequeue()(form); else form.Close();
                };
                timer.Start();
                action();
            }
            // Each step must have been used, that is, at least as many dialogs opened as steps
            // given.
            Assert.Empty(queue);
            return captions;
        }

        public static Action<Form> Type(string text) => f =>
        {
            // The control named "path" is searched for in all nested controls; indexing [0] throws
            // when the dialog has none.
            f.Controls.Find("path", true)[0].Text = text;
            ((Button)f.AcceptButton).PerformClick();
        };

        /// <summary>
        /// Mnemonic markers are dropped, so "&amp;Yes" matches "Yes"; First throws when no button
        /// matches.
        /// </summary>
        public static Action<Form> Click(string text) => f =>
            Buttons(f).First(b => b.Text.Replace("&", "") == text).PerformClick();

        /// <summary>
        /// All buttons at any depth, each control's own children following right after it.
        /// </summary>
        static IEnumerable<Button> Buttons(System.Windows.Forms.Control control) =>
            control.Controls.Cast<System.Windows.Forms.Control>().SelectMany(c => (c is Button b ? new[] { b } : new Button[0]).Concat(Buttons(c)));
    }
}
