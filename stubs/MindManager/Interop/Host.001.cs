// Stand-in for the host's interop assembly: the members part 001 calls.
using System.Collections;

namespace Elnerex.MindManager.Interop
{
    public enum MmStockIcon { mmStockIconUnknown = 0, mmStockIconLightbulb, mmStockIconQuestionMark, mmStockIconExclamationMark }

    public enum MmIconType { mmIconTypeStock = 1, mmIconTypeCustom }

    public partial interface CommandBar { }

    public partial interface Application
    {
        int Left { get; }
        int Top { get; }
        int Width { get; }
        int Height { get; }
    }

    public partial interface Topic
    {
        bool IsMainTopic { get; }
        bool IsSubTopic { get; }
        Topics SubTopics { get; }
        ColorValue TextColor { get; }
        ColorValue FillColor { get; }
        Icons AllIcons { get; }
        Icons UserIcons { get; }
    }

    public partial interface ColorValue
    {
        void SetARGB(byte alpha, byte red, byte green, byte blue);
        void GetARGB(out byte alpha, out byte red, out byte green, out byte blue);
    }

    public partial interface Icons : IEnumerable
    {
        void AddStockIcon(MmStockIcon stockIcon, bool unique);
    }

    public partial interface Icon
    {
        MmIconType Type { get; }
        MmStockIcon StockIcon { get; }
    }

    public partial interface Notes
    {
        string Text { get; set; }
        void Commit();
    }

    public partial interface Task
    {
        MmTaskPriority Priority { get; set; }
    }

    public partial interface Transaction
    {
        void Commit();
    }

    public partial interface MapMarkerGroups : IEnumerable
    {
        MapMarkerGroup AddIconMarkerGroup(string name);
    }

    public partial interface MapMarkerGroup : IMapMarkerGroup
    {
        MapMarker AddStockIconMarker(string label, MmStockIcon stockIcon);
    }

    public partial interface MapMarker : IMapMarker
    {
        MmMapMarkerGroupType Type { get; }
        Icon Icon { get; }
        void Delete();
    }
}
