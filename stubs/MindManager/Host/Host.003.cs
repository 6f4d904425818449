// Stand-in for the host: what part 003 (TelmeTro) needs for its start and ribbon.
namespace Elnerex.MindManager.Host
{
    public partial class ApplicationClass
    {
        /// <summary>The help topic last asked for; a host without a help viewer keeps it.</summary>
        public int HelpShown;
    }
}
