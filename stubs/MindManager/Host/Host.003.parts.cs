// Stand-in for the host: what part 003's map parts and their refresh call. A map part template is read
// in its plainest form: an XML file holding one ap:Topic (the form of Topic.Xml) with its text, its
// ap:Attributes (by namespace), its ap:Topic subtopics and its ap:BusinessTopic type.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public partial class TopicClass
    {
        readonly TextLabelsClass _textLabels = new TextLabelsClass();

        /// <summary>
        /// A template file's topic becomes a subtopic, last; then its business type is set, which
        /// raises the type's BusinessTopicAdded. No file gives a new empty subtopic.
        /// </summary>
        internal Topic AddFromFile(string file)
        {
            if (string.IsNullOrEmpty(file)) return AddSubTopic("");
            var element = XElement.Load(file);
            var topic = FromXml(element, this);
            Insert(topic, Children.Count);
            var businessType = (string)element.Element(Ap + "BusinessTopic")?.Attribute("BusinessTypeUri");
            if (!string.IsNullOrEmpty(businessType)) topic.BusinessTopic.BusinessTypeUri = businessType;
            return topic;
        }

        TopicClass FromXml(XElement element, TopicClass parent)
        {
            var topic = new TopicClass(_document, parent, (string)element.Element(Ap + "Text")?.Attribute("PlainText") ?? "");
            foreach (var attributes in element.Elements(Ap + "Attributes"))
                foreach (var attribute in attributes.Elements(Ap + "Attribute"))
                    topic[(string)attributes.Attribute("Namespace")].SetAttributeValue((string)attribute.Attribute("Name"), (string)attribute.Attribute("Value"));
            foreach (var subTopic in element.Elements(Ap + "Topic")) topic.Children.Add(FromXml(subTopic, topic));
            return topic;
        }

        internal void MoveHere(TopicClass topic)
        {
            if (topic.Parent != null) topic.Parent.Children.Remove(topic); else _document.Floating.Remove(topic);
            Insert(topic, Children.Count);
        }

        /// <summary>What the user's edit of a business topic's data does: its business type's editor starts.</summary>
        public bool EditBusinessTopic()
        {
            bool cancel = false;
            _document.App.BusinessTypes.Find(BusinessTopic.BusinessTypeUri)?.RaiseStartEditor(this, out cancel);
            return !cancel;
        }
    }

    public partial class BusinessTopicClass
    {
        public void Refresh() => _topic.Refresh();

        /// <summary>The topic keeps its content and stops being a business topic.</summary>
        public void ConvertToRegular()
        {
            BusinessTypeUri = "";
            BusinessTypeVariationUri = "";
        }
    }

    public partial class BusinessTypeClass
    {
        public event IDataContainerDefinitionEvents_StartEditorEventHandler StartEditor;
        public void RemoveAll() => VariationIcons.Clear();

        internal void RaiseStartEditor(Topic topic, out bool cancel)
        {
            cancel = false;
            StartEditor?.Invoke(topic, out cancel);
        }
    }

    public partial class CustomPropertyDefinitionClass
    {
        public CustomPropertyFormat Format { get; } = new CustomPropertyFormatClass();
    }

    /// <summary>A custom property's format; list options count from 1.</summary>
    public class CustomPropertyFormatClass : CustomPropertyFormat
    {
        readonly List<string> _options = new List<string>();
        public MmCustomPropertyFormatType FormatType { get; set; }
        public void AddListOption(string option) => _options.Add(option);
        public int GetListOptionCount() => _options.Count;
        public string GetListOption(int index) => index >= 1 && index <= _options.Count ? _options[index - 1] : "";
    }

    public partial class CustomPropertiesClass
    {
        public void InsertCustomProperties() { }
        public void RemoveCustomProperty(string uri) => Items.RemoveAll(p => p.Uri == uri);
    }

    /// <summary>A topic's hyperlinks: the one it holds, or none.</summary>
    public class HyperlinksClass : Hyperlinks
    {
        readonly TopicClass _topic;
        public HyperlinksClass(TopicClass topic) { _topic = topic; }
        public int Count => _topic.HasHyperlink ? 1 : 0;
        public IEnumerator GetEnumerator() => (_topic.HasHyperlink ? new[] { _topic.Hyperlink } : new Hyperlink[0]).GetEnumerator();
        public void Remove(int index) { if (index == 1) _topic.Hyperlink?.Delete(); }
    }

    public partial class MapMarkerGroupsClass
    {
        public MapMarkerGroup AddTextLabelMarkerGroup(string name)
        {
            var group = new MapMarkerGroupClass(name, MmMapMarkerGroupType.mmMapMarkerGroupTypeTextLabel, new IconClass[0]);
            Items.Add(group);
            return group;
        }
    }

    public class TextLabelsClass : TextLabels
    {
        public readonly List<string> Labels = new List<string>();
        public bool ContainsTextLabel(string label) => Labels.Contains(label);
        public void AddTextLabel(string label, bool autoCreate) { if (!Labels.Contains(label)) Labels.Add(label); }
        public void RemoveTextLabel(string label) => Labels.Remove(label);
    }

    /// <summary>A topic's shape: automatic, or as set.</summary>
    public class ShapeClass : Shape
    {
        public bool Automatic { get; private set; } = true;
        public void SetAutomatic() => Automatic = true;
    }

    public class TextFontClass : TextFont
    {
        public bool Bold { get; set; }
    }

    public partial class TaskClass
    {
        public bool StartDateReadOnly { get; set; }
        public bool DueDateReadOnly { get; set; }
        public bool DurationReadOnly { get; set; }
        public bool EffortReadOnly { get; set; }
        public bool CompleteReadOnly { get; set; }
        public double DurationInHours { get; set; }
        public void SetEffort(MmDurationUnit unit, int value) => EffortMinutes = value * Minutes(unit);
    }

    /// <summary>Rich text is kept as its plain text; it is given back as RTF with the topic's bold.</summary>
    static class Rtf
    {
        public static string ToPlain(string rtf)
        {
            if (rtf == null || !rtf.StartsWith("{\\rtf")) return rtf ?? "";
            var text = Regex.Replace(rtf, @"\{\\(fonttbl|colortbl)([^{}]|\{[^{}]*\})*\}", "");
            text = Regex.Replace(text, @"\\par\b ?", "\n");
            text = Regex.Replace(text, @"\\[a-z]+-?\d* ?", "");
            return text.Replace("{", "").Replace("}", "").Trim('\r', '\n');
        }

        public static string FromPlain(string text, bool bold) => @"{\rtf1\ansi" + (bold ? @"\b" : "") + @"\f0 " + text.Replace("\\", "\\\\").Replace("{", "\\{").Replace("}", "\\}") + "}";
    }

    public partial class TitleClass
    {
        public string Text { get => _topic.Text; set => _topic.Text = value; }
        public string TextRTF => Rtf.FromPlain(_topic.Text, _topic.Font != null && _topic.Font.Bold);
        public void InsertText(int position, string text) => _topic.Text = _topic.Text.Insert(System.Math.Min(System.Math.Max(position, 0), _topic.Text.Length), text);
        public void InsertTextRTF(int position, string rtf) => InsertText(position, Rtf.ToPlain(rtf));
    }

    public partial class NotesClass
    {
        public bool ReadOnly { get; set; }
        public string TextRTF { get => Rtf.FromPlain(Text, false); set => Text = Rtf.ToPlain(value); }
    }
}
