using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using DraraVan.Connectors;
using DraraVan.Utilities;
using SharePointStub;
using Xunit;

namespace DraraVan.Tests
{
    /// <summary>
    /// Starts the SharePoint stand-in in this process, on a free 127.0.0.1 port, over a fresh
    /// copy of its seed file.
    /// </summary>
    public sealed class StandIn : IDisposable
    {
        public const int cTimeout = 20000;
        private readonly SharePointServer mServer;

        public StandIn()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            mServer = new SharePointServer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.xml"));
            mServer.Start(port);
        }

        public Uri Url(string path)
        {
            return new Uri(mServer.BaseUrl + path.TrimStart('/'));
        }

        public void Dispose()
        {
            mServer.Stop();
        }

        /// <summary>
        /// Starts a call and waits for the event it raises.
        /// </summary>
        public static void Await(Action<Action> subscribe, Func<bool> start)
        {
            // Completions go to the thread pool, not to the test runner's own context.
            var previous = SynchronizationContext.Current;
            SynchronizationContext.SetSynchronizationContext(null);
            try
            {
                var done = new ManualResetEventSlim();
                subscribe(done.Set);
                Assert.True(start());
                Assert.True(done.Wait(cTimeout), "no completion event");
            }
            finally
            {
                SynchronizationContext.SetSynchronizationContext(previous);
            }
        }

        public Site Connect(string path)
        {
            var site = new Site(new ActivityReporter(), Url(path));
            Await(d => site.TestConnectionCompleted += s => d(), site.TestConnection);
            Assert.True(site.IsAuthorized, site.Message);
            return site;
        }

        public List ConnectList(string path, string title)
        {
            var site = Connect(path);
            Await(d => site.GetListsCompleted += s => d(), site.GetLists);
            var list = site.Lists.Find(l => l.DisplayName == title);
            Await(d => list.ReadSchemaCompleted += s => d(), list.ReadSchema);
            return list;
        }

        /// <summary>
        /// Runs a call on this thread as on the host's UI thread: completions come back through
        /// its message loop, and each login dialog shown is answered as a user would, with a
        /// user name and password and OK (Cancel for a null password).
        /// </summary>
        public static void AwaitOnUiThread(Action<Action> subscribe, Func<bool> start, params string[] answers)
        {
            var previous = SynchronizationContext.Current;
            SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            bool done = false;
            int next = 0;
            var timer = new System.Windows.Forms.Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                foreach (Form form in Application.OpenForms)
                    if (form.Name == "WindowsLogin" && form.Visible && next < answers.Length)
                    {
                        form.Controls["Username"].Text = answers[next];
                        form.Controls["Password"].Text = answers[next + 1] ?? "";
                        ((Button)form.Controls[answers[next + 1] == null ? "cancel" : "ok"]).PerformClick();
                        next += 2;
                        break;
                    }
            };
            try
            {
                timer.Start();
                subscribe(() => done = true);
                Assert.True(start());
                var until = DateTime.Now.AddMilliseconds(cTimeout);
                while (!done && DateTime.Now < until)
                {
                    Application.DoEvents();
                    Thread.Sleep(10);
                }
            }
            finally
            {
                timer.Dispose();
                SynchronizationContext.SetSynchronizationContext(previous);
            }
            Assert.True(done, "no completion event");
            Assert.Equal(answers.Length, next);
        }
    }
}
