// Stand-in for the host's interop assembly: the members part 005 calls.
namespace Elnerex.MindManager.Interop
{
    public enum MmIconType { mmIconTypeStock = 1, mmIconTypeCustom }
    public enum MmStockIcon { mmStockIconUnknown = 0, mmStockIconExclamationMark = 2, mmStockIconLightbulb = 8, mmStockIconQuestionMark = 15, mmStockIconScales = 49 }
    public enum MmGraphicType { mmGraphicTypeJpeg = 2 }

    public partial interface Application
    {
        DocumentWindows Windows { get; }
        Utilities Utilities { get; }
    }

    public partial interface DocumentWindows
    {
        int Count { get; }
    }

    public partial interface Utilities
    {
        string GetCustomIconSignature(string fileName);
    }

    public partial interface Document
    {
        bool IsValid { get; }
    }

    public partial interface DocumentObject : IDocumentObject { }

    public partial interface Topic : DocumentObject
    {
        bool IsMainTopic { get; }
        bool IsSubTopic { get; }
        bool HasAttributesNamespace(string pNamespaceUri);
        CustomAttributes CustomAttributes(string pNamespaceUri);
        Topics SubTopics(bool includeFiltered = false);
        Icons AllIcons { get; }
        Icons UserIcons { get; }
        TopicColor TextColor { get; }
        TopicColor FillColor { get; }
    }

    public partial interface TopicColor
    {
        void SetARGB(byte alpha, byte red, byte green, byte blue);
        void GetARGB(out byte alpha, out byte red, out byte green, out byte blue);
    }

    public partial interface Icons
    {
        bool this[string customIconSignature] { get; }
        bool HasStockIcon(MmStockIcon stockIcon);
        void AddStockIcon(MmStockIcon stockIcon, bool replace);
        void RemoveStockIcon(MmStockIcon stockIcon);
        void AddCustomIconFromMap(string customIconSignature, bool replace);
        void RemoveCustomIcon(string customIconSignature);
    }

    public partial interface Icon
    {
        MmIconType Type { get; }
        string Name { get; }
        MmStockIcon StockIcon { get; }
        string CustomIconSignature { get; }
    }

    public partial interface MapMarkerGroups
    {
        int Count { get; }
        MapMarkerGroup this[int index] { get; }
    }

    public partial interface MapMarkerGroup : IMapMarkerGroup
    {
        int Count { get; }
        MapMarker this[int index] { get; }
    }

    public partial interface MapMarker : IMapMarker
    {
        MmMapMarkerGroupType Type { get; }
        Icon Icon { get; }
        void SaveIcon(string fileName, MmGraphicType graphicType);
    }

    public partial interface Selection
    {
        bool HasTopic { get; }
        void Remove(object pObject);
    }

    public partial interface Range
    {
        DocumentObject FindByGuid(string guid);
    }

    public partial interface CustomAttributes
    {
        bool HasAttribute(string name);
        void DeleteAttribute(string name);
    }

    public partial interface Task
    {
        MmTaskPriority Priority { get; set; }
        int Complete { get; set; }
    }

    public partial interface Transaction
    {
        void Commit();
    }

    public partial interface Title
    {
        string GetDisplayText(int maxLength);
    }

    public partial interface Command
    {
        bool Mutable { get; set; }
    }

    public partial interface RibbonGroup
    {
        void Delete();
    }
}
