// Stand-in for the host program's start: MindManagerHost.exe [--edition NAME] ADDIN.dll... loads each add-in and shows the window.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;
using Extensibility;

namespace Elnerex.MindManager.Host
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            var edition = MmEdition.mmEdition14Professional;
            var dlls = new List<string>();
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--edition" && i + 1 < args.Length) edition = (MmEdition)Enum.Parse(typeof(MmEdition), args[++i]);
                else dlls.Add(args[i]);
            }
            // An add-in's own dependencies are found beside it.
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) => dlls.Select(d => System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(d)), new AssemblyName(e.Name).Name + ".dll"))
                .Where(System.IO.File.Exists).Select(Assembly.LoadFrom).FirstOrDefault();
            System.Windows.Forms.Application.EnableVisualStyles();
            var app = new ApplicationClass(edition);
            using (var window = new HostWindow(app))
            {
                app.hWnd = window.Handle.ToInt32();
                app.Documents.Add(true);
                var addIns = dlls.Select(d => AddIns.Connect(app, Assembly.LoadFrom(d))).ToList();
                foreach (var addIn in addIns) AddIns.StartupComplete(addIn);
                window.FormClosing += (s, e) => { foreach (var addIn in addIns) AddIns.Disconnect(addIn); };
                window.ShowRibbon();
                System.Windows.Forms.Application.Run(window);
            }
            return 0;
        }
    }

    /// <summary>What the host does with an add-in: creates its IDTExtensibility2 class and calls it as the host would.</summary>
    public static class AddIns
    {
        public static IDTExtensibility2 Connect(ApplicationClass app, Assembly assembly)
        {
            // This stub creates the first concrete IDTExtensibility2 class it finds in an assembly
            // loaded from a file path, unlike the host, which creates each COM add-in from its
            // registration by ProgID.
            var type = assembly.GetTypes().First(t => typeof(IDTExtensibility2).IsAssignableFrom(t) && !t.IsAbstract);
            var addIn = (IDTExtensibility2)Activator.CreateInstance(type);
            Array custom = new object[0];
            addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, addIn, ref custom);
            return addIn;
        }

        public static void StartupComplete(IDTExtensibility2 addIn)
        {
            Array custom = new object[0];
            addIn.OnStartupComplete(ref custom);
        }

        public static void Disconnect(IDTExtensibility2 addIn)
        {
            Array custom = new object[0];
            addIn.OnBeginShutdown(ref custom);
            addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom);
        }
    }
}
