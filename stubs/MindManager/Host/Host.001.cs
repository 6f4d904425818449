// Stand-in for the host: what part 001 calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public partial class ApplicationClass
    {
        System.Windows.Forms.Control Window => System.Windows.Forms.Control.FromHandle(new IntPtr(hWnd));
        public int Left => Window?.Left ?? 0;
        public int Top => Window?.Top ?? 0;
        public int Width => Window?.Width ?? 0;
        public int Height => Window?.Height ?? 0;
    }

    public partial class TopicClass
    {
        readonly ColorValueClass _textColor = new ColorValueClass(), _fillColor = new ColorValueClass();
        readonly IconsClass _icons = new IconsClass();

        public bool IsMainTopic => Parent != null && Parent.IsCentralTopic;
        public bool IsSubTopic => Parent != null && !Parent.IsCentralTopic;
        public Topics SubTopics => get_SubTopics();
        public ColorValue TextColor => _textColor;
        public ColorValue FillColor => _fillColor;
        /// <summary>The topic's icons; the user's icons are all of them here.</summary>
        public Icons AllIcons => _icons;
        public Icons UserIcons => _icons;
        public IconsClass IconList => _icons;
    }

    public class ColorValueClass : ColorValue
    {
        byte _a, _r, _g, _b;
        public void SetARGB(byte alpha, byte red, byte green, byte blue) { _a = alpha; _r = red; _g = green; _b = blue; }
        public void GetARGB(out byte alpha, out byte red, out byte green, out byte blue) { alpha = _a; red = _r; green = _g; blue = _b; }
    }

    public class IconsClass : Icons
    {
        public readonly List<IconClass> Items = new List<IconClass>();
        public IEnumerator GetEnumerator() => Items.ToArray().GetEnumerator();

        /// <summary>With unique set, a stock icon the topic has already is not added again.</summary>
        public void AddStockIcon(MmStockIcon stockIcon, bool unique)
        {
            if (!unique || !Items.Any(i => i.StockIcon == stockIcon)) Items.Add(new IconClass(stockIcon));
        }
    }

    public class IconClass : Icon
    {
        public IconClass(MmStockIcon stockIcon) { StockIcon = stockIcon; }
        public MmIconType Type => MmIconType.mmIconTypeStock;
        public MmStockIcon StockIcon { get; }
    }

    public class NotesClass : Notes
    {
        public string Text { get; set; } = "";
        /// <summary>The text is kept as it was set.</summary>
        public void Commit() { }
    }

    public partial class TransactionClass
    {
        /// <summary>Ends a transaction that was started; the map holds its changes already.</summary>
        public void Commit() => IsExecuting = false;
    }

    public class MapMarkerGroupsClass : MapMarkerGroups
    {
        public readonly List<MapMarkerGroupClass> Items = new List<MapMarkerGroupClass>();
        public IEnumerator GetEnumerator() => Items.ToArray().GetEnumerator();

        public MapMarkerGroup AddIconMarkerGroup(string name)
        {
            var group = new MapMarkerGroupClass(MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon) { Name = name };
            Items.Add(group);
            return group;
        }
    }

    public class MapMarkerGroupClass : MapMarkerGroup
    {
        readonly AttributeStore _attributes = new AttributeStore();
        public readonly List<MapMarkerClass> Items = new List<MapMarkerClass>();

        public MapMarkerGroupClass(MmMapMarkerGroupType type) { Type = type; }

        public string Name { get; set; }
        public MmMapMarkerGroupType Type { get; }
        public bool MutuallyExclusive { get; set; }
        public string GroupId { get; } = Guid.NewGuid().ToString("B").ToUpperInvariant();
        public IEnumerator GetEnumerator() => Items.ToArray().GetEnumerator();
        public CustomAttributes GetAttributes(string pNamespaceUri) => _attributes.Get(pNamespaceUri);
        public MapMarker AddTextLabelMarker(string pLabel) => Add(new MapMarkerClass(this, null) { Label = pLabel });
        public MapMarker AddStockIconMarker(string label, MmStockIcon stockIcon) => Add(new MapMarkerClass(this, new IconClass(stockIcon)) { Label = label });

        MapMarker Add(MapMarkerClass marker)
        {
            Items.Add(marker);
            return marker;
        }
    }

    public class MapMarkerClass : MapMarker
    {
        readonly MapMarkerGroupClass _group;

        public MapMarkerClass(MapMarkerGroupClass group, IconClass icon) { _group = group; Icon = icon; }

        public string Label { get; set; }
        public MmMapMarkerGroupType Type => _group.Type;
        public Icon Icon { get; }
        public void Delete() => _group.Items.Remove(this);
    }
}
