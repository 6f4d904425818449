// Stand-in for the host's interop assembly: the members part 001 calls (those it shares with 005 stand in Host.005.cs).
using System.Collections;

namespace Elnerex.MindManager.Interop
{
    public partial interface CommandBar { }

    public partial interface Application
    {
        int Left { get; }
        int Top { get; }
        int Width { get; }
        int Height { get; }
    }

    public partial interface Icons : IEnumerable { }

    public partial interface Notes
    {
        string Text { get; set; }
        void Commit();
    }

    public partial interface MapMarkerGroups : IEnumerable
    {
        MapMarkerGroup AddIconMarkerGroup(string name);
    }

    public partial interface MapMarkerGroup
    {
        MapMarker AddStockIconMarker(string label, MmStockIcon stockIcon);
    }

    public partial interface MapMarker
    {
        void Delete();
    }
}
