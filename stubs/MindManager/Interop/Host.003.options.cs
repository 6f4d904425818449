// Stand-in for the host's interop assembly: the members part 003 (TelmeTro) calls for its option pane.
namespace Elnerex.MindManager.Interop
{
    public partial interface OptionPanes
    {
        OptionPane Add(int id, string caption);
    }

    public partial interface OptionPane : IOptionPaneEvents_Event
    {
        void Delete();
    }
}

namespace Elnerex.MindManager.Interop
{
    public partial interface NotificationsDialog : INotificationsDialog { }
}
