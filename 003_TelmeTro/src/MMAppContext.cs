using Elnerex.MindManager.Interop;
using TelmeTro.Commands;
using TelmeTro.MMHelpers;

namespace TelmeTro
{
    /// <summary>
    /// What the add-in shares while it is connected: the host application, whether the licence
    /// check enabled the add-in, the document event handlers, the activity reporters, the embedded
    /// browser hook, the SharePoint cache and the dashboard business topic. Connect fills it and
    /// clears it again on disconnection.
    /// </summary>
    public sealed class MMAppContext
    {
        private static readonly MMAppContext _instance = new MMAppContext();

        private MMAppContext()
        {
        }

        public static MMAppContext Instance
        {
            get { return _instance; }
        }

        public Application MMApp { get; set; }

        /// <summary>Set from the licence check alone; false until it has decided.</summary>
        public bool AddInEnabled { get; set; }

        public MMEventHandlers EventHandlers { get; set; }

        public NestedActivityReporter AddInReporter { get; set; }

        public XmlActivityReporter XmlReporter { get; set; }

        public NestedLogReporter GALVOMEXLogReporter { get; set; }

        public MMEmbeddedBrowser EmbeddedBrowser { get; set; }

        public TelmeTro.Data.SPCache SPCache { get; set; } = new TelmeTro.Data.SPCache();

        public SPDashboardBusinessTopic DashboardBusinessTopic { get; set; }
    }
}
