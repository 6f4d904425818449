// Stand-in for the host: what part 005 calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using Elnerex.MindManager.Interop;
using Icon = Elnerex.MindManager.Interop.Icon;

namespace Elnerex.MindManager.Host
{
    public partial class ApplicationClass
    {
        /// <summary>Each open map has one window.</summary>
        public DocumentWindows Windows => new DocumentWindowsClass { Count = _documents.Count };
        public Utilities Utilities { get; } = new UtilitiesClass();
    }

    public class DocumentWindowsClass : DocumentWindows
    {
        public int Count { get; set; }
    }

    public class UtilitiesClass : Utilities
    {
        /// <summary>A custom icon is known by a hash of its image file.</summary>
        public string GetCustomIconSignature(string fileName)
        {
            using (var md5 = MD5.Create()) return BitConverter.ToString(md5.ComputeHash(File.ReadAllBytes(fileName))).Replace("-", "");
        }
    }

    public partial class CommandClass
    {
        public bool Mutable { get; set; }
    }

    public partial class RibbonGroupClass
    {
        internal RibbonTabClass Tab;
        public void Delete() => Tab.Items.Remove(this);
    }

    public partial class DocumentClass
    {
        MapMarkerGroupsClass _markers;

        public bool IsValid => _app.Documents.Cast<object>().Contains(this);

        /// <summary>A new map's marker list: priorities, progress and a group of icons.</summary>
        MapMarkerGroupsClass Markers => _markers ?? (_markers = new MapMarkerGroupsClass(
            new MapMarkerGroupClass("Priority", MmMapMarkerGroupType.mmMapMarkerGroupTypePriority, Enumerable.Range(1, 5).Select(i => new IconClass { Name = "TaskPriorityIcon-" + i })),
            new MapMarkerGroupClass("Progress", MmMapMarkerGroupType.mmMapMarkerGroupTypePercentageComplete, new[] { 0, 2, 4, 6, 8 }.Select(i => new IconClass { Name = "TaskCompleteIcon-" + i })),
            new MapMarkerGroupClass("Icons", MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, new[] { MmStockIcon.mmStockIconLightbulb, MmStockIcon.mmStockIconQuestionMark, MmStockIcon.mmStockIconScales, MmStockIcon.mmStockIconExclamationMark }
                .Select(s => new IconClass { Type = MmIconType.mmIconTypeStock, StockIcon = s, Name = "StockIcon-" + (int)s })
                .Concat(new[] { new IconClass { Type = MmIconType.mmIconTypeCustom, CustomIconSignature = "CustomIcon-Star" } }))));

        /// <summary>Every topic of the map: the central topic, its subtopics and the floating topics.</summary>
        internal IEnumerable<TopicClass> AllTopics() => new[] { _central }.Concat(Floating).SelectMany(t => new[] { t }.Concat(t.AllSubTopics.Cast<TopicClass>()));
    }

    public partial class CustomAttributesClass
    {
        public bool HasAttribute(string name) => Values.ContainsKey(name);
        public void DeleteAttribute(string name) { Values.Remove(name); Changed?.Invoke(); }
    }

    public class RangeClass : Range
    {
        readonly DocumentClass _document;
        public RangeClass(DocumentClass document) { _document = document; }
        public int Count => _document.AllTopics().Count();
        public object this[int index] => _document.AllTopics().ElementAt(index - 1);
        public DocumentObject FindByGuid(string guid) => _document.AllTopics().FirstOrDefault(t => t.Guid == guid);
    }

    public partial class TopicClass
    {
        IconsClass _icons;

        public bool IsMainTopic => Parent != null && Parent.IsCentralTopic;
        public bool IsSubTopic => Parent != null && !Parent.IsCentralTopic;
        public bool HasAttributesNamespace(string pNamespaceUri) => get_HasAttributesNamespace(pNamespaceUri);
        public CustomAttributes CustomAttributes(string pNamespaceUri) => this[pNamespaceUri];
        public Topics SubTopics(bool includeFiltered = false) => get_SubTopics(includeFiltered);
        public Icons AllIcons => _icons ?? (_icons = new IconsClass(this));
        public Icons UserIcons => AllIcons;
        public TopicColor TextColor { get; } = new TopicColorClass();
        public TopicColor FillColor { get; } = new TopicColorClass();
    }

    public partial class TitleClass : Title
    {
        readonly TopicClass _topic;
        public TitleClass(TopicClass topic) { _topic = topic; }
        public string GetDisplayText(int maxLength) => _topic.Text.Length > maxLength ? _topic.Text.Substring(0, maxLength) : _topic.Text;
    }

    /// <summary>The icons on a topic: stock icons and custom icons by signature.</summary>
    public class IconsClass : Icons
    {
        readonly TopicClass _topic;
        public readonly List<MmStockIcon> Stock = new List<MmStockIcon>();
        public readonly List<string> Custom = new List<string>();

        public IconsClass(TopicClass topic) { _topic = topic; }

        public bool this[string customIconSignature] => Custom.Contains(customIconSignature);
        public bool HasStockIcon(MmStockIcon stockIcon) => Stock.Contains(stockIcon);
        public void AddStockIcon(MmStockIcon stockIcon, bool replace) => Change(() => { if (!Stock.Contains(stockIcon)) Stock.Add(stockIcon); });
        public void RemoveStockIcon(MmStockIcon stockIcon) => Change(() => Stock.Remove(stockIcon));
        public void AddCustomIconFromMap(string customIconSignature, bool replace) => Change(() => { if (!Custom.Contains(customIconSignature)) Custom.Add(customIconSignature); });
        public void RemoveCustomIcon(string customIconSignature) => Change(() => Custom.Remove(customIconSignature));
        public IEnumerator GetEnumerator() => Stock.Select(i => new IconClass { Type = MmIconType.mmIconTypeStock, StockIcon = i })
            .Concat(Custom.Select(c => new IconClass { Type = MmIconType.mmIconTypeCustom, CustomIconSignature = c })).ToArray().GetEnumerator();

        void Change(System.Action change)
        {
            change();
            ((DocumentClass)_topic.Document).App.Fire(MmDocumentEventFlags.mmEventFlagObjectModified, (DocumentClass)_topic.Document, _topic);
        }
    }

    public class IconClass : Icon
    {
        public MmIconType Type { get; set; }
        public string Name { get; set; } = "";
        public MmStockIcon StockIcon { get; set; }
        public string CustomIconSignature { get; set; } = "";
    }

    public partial class MapMarkerGroupsClass : MapMarkerGroups
    {
        public readonly List<MapMarkerGroupClass> Items;
        public MapMarkerGroupsClass(params MapMarkerGroupClass[] groups) { Items = groups.ToList(); }
        public int Count => Items.Count;
        public MapMarkerGroup this[int index] => Items[index - 1];
        public IEnumerator GetEnumerator() => Items.ToArray().GetEnumerator();

        public MapMarkerGroup AddIconMarkerGroup(string name)
        {
            var group = new MapMarkerGroupClass(name, MmMapMarkerGroupType.mmMapMarkerGroupTypeIcon, new IconClass[0]);
            Items.Add(group);
            return group;
        }
    }

    public class MapMarkerGroupClass : MapMarkerGroup
    {
        public readonly List<MapMarkerClass> Items;
        readonly AttributeStore _attributes = new AttributeStore();

        public MapMarkerGroupClass(string name, MmMapMarkerGroupType type, IEnumerable<IconClass> icons)
        {
            Name = name;
            Type = type;
            Items = icons.Select(i => new MapMarkerClass(this) { Icon = i, Label = i.Name }).ToList();
        }

        public string Name { get; set; }
        public MmMapMarkerGroupType Type { get; }
        public int Count => Items.Count;
        public MapMarker this[int index] => Items[index - 1];
        public IEnumerator GetEnumerator() => Items.ToArray().GetEnumerator();
        public bool MutuallyExclusive { get; set; }
        public string GroupId => Name;
        public CustomAttributes GetAttributes(string pNamespaceUri) => _attributes.Get(pNamespaceUri);
        public MapMarker AddTextLabelMarker(string pLabel) => Add(new MapMarkerClass(this) { Label = pLabel });
        public MapMarker AddStockIconMarker(string label, MmStockIcon stockIcon) => Add(new MapMarkerClass(this) { Label = label, Icon = new IconClass { Type = MmIconType.mmIconTypeStock, StockIcon = stockIcon } });
        internal void Remove(MapMarkerClass marker) => Items.Remove(marker);

        MapMarker Add(MapMarkerClass marker)
        {
            Items.Add(marker);
            return marker;
        }
    }

    public class MapMarkerClass : MapMarker
    {
        readonly MapMarkerGroupClass _group;
        public MapMarkerClass(MapMarkerGroupClass group) { _group = group; }
        public MmMapMarkerGroupType Type => _group.Type;
        public void Delete() => _group.Remove(this);
        public Icon Icon { get; set; }
        public string Label { get; set; }

        /// <summary>Writes the marker's icon as a small picture: a coloured square with the icon's number.</summary>
        public void SaveIcon(string fileName, MmGraphicType graphicType)
        {
            var name = Icon.Type == MmIconType.mmIconTypeCustom ? Icon.CustomIconSignature : Icon.Name;
            using (var bitmap = new Bitmap(16, 16))
            using (var g = Graphics.FromImage(bitmap))
            using (var font = new Font(FontFamily.GenericSansSerif, 7))
            {
                g.Clear(Color.FromArgb(255, 80 + (int)Type * 40 % 170, 120, 200 - (int)Type * 30 % 150));
                g.DrawString(new string(name.Where(char.IsDigit).ToArray()), font, Brushes.White, 0, 2);
                // The graphicType argument is ignored here and the file is always written as JPEG,
                // whatever type is asked for; the host writes the image in the requested graphic
                // type.
                bitmap.Save(fileName, ImageFormat.Jpeg);
            }
        }
    }
}
