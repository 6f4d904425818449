// Stand-in for the host: what part 002 calls.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public partial class ApplicationClass
    {
        public readonly BusinessTypeRegistryClass BusinessTypes = new BusinessTypeRegistryClass();
        /// <summary>
        /// Hidden maps are listed too in this stub, so a map added with Visible false is still
        /// here. The host lists only the maps that are shown.
        /// </summary>
        public Documents VisibleDocuments => _documents;
        public string this[MmDirectory directory] => GetPath(directory);
    }

    public partial class DocumentClass
    {
        /// <summary>
        /// The view mode is always map view in this stub, whatever view the host would be showing.
        /// </summary>
        public MmViewMode ActiveViewMode => MmViewMode.mmViewModeMapView;
    }

    public partial class TopicClass
    {
        static readonly XNamespace Ap = "http://schemas.elnerex.com/MindManager/Application/2003";
        HyperlinkClass _hyperlink;
        BusinessTopicClass _businessTopic;
        bool _readOnly;

        internal void DeleteHyperlink() => _hyperlink = null;

        /// <summary>The topic as XML: its text, read-only or not.</summary>
        string GetXml()
        {
            var text = new XElement(Ap + "Text", new XAttribute("PlainText", _text));
            if (_readOnly) text.Add(new XAttribute("ReadOnly", "true"));
            return new XElement(Ap + "Topic", new XAttribute(XNamespace.Xmlns + "ap", Ap), text).ToString(SaveOptions.DisableFormatting);
        }

        void SetXml(string xml)
        {
            var text = XElement.Parse(xml).Element(Ap + "Text");
            _readOnly = (string)text?.Attribute("ReadOnly") == "true";
            Text = (string)text?.Attribute("PlainText") ?? _text;
        }

        /// <summary>What the user's refresh of a business topic does: its business type's Refresh runs.</summary>
        public void Refresh() => _document.App.BusinessTypes.Find(BusinessTopic.BusinessTypeUri)?.RaiseRefresh(_document, this);

        internal void RaiseBusinessTopicAdded() => _document.App.BusinessTypes.Find(BusinessTopic.BusinessTypeUri)?.RaiseBusinessTopicAdded(_document, this);
    }

    public partial class SelectionClass
    {
        public bool IsMultiple => _items.Count > 1;
        public bool IsValid => _items.OfType<Topic>().All(t => t.IsValid);

        public void Set(object pObject)
        {
            _items.Clear();
            Add(pObject);
        }
    }

    public class HyperlinkClass : Hyperlink
    {
        readonly TopicClass _topic;

        /// <summary>A new link is absolute when its address is a rooted path or a URL.</summary>
        public HyperlinkClass(TopicClass topic, string address)
        {
            _topic = topic;
            Address = address;
            Absolute = System.IO.Path.IsPathRooted(address) || address.Contains("://");
        }

        public string Address { get; }
        public bool Absolute { get; set; }
        public void Delete() => _topic.DeleteHyperlink();
    }

    public partial class BusinessTopicClass : BusinessTopic
    {
        readonly TopicClass _topic;
        string _uri = "";

        public BusinessTopicClass(TopicClass topic) { _topic = topic; }

        /// <summary>A topic given a registered business type raises that type's BusinessTopicAdded.</summary>
        public string BusinessTypeUri
        {
            get => _uri;
            set
            {
                if (_uri == value) return;
                _uri = value ?? "";
                _topic.RaiseBusinessTopicAdded();
            }
        }

        public string BusinessTypeVariationUri { get; set; } = "";
    }

    public class BusinessTypeRegistryClass : BusinessTypeRegistry
    {
        public readonly Dictionary<string, BusinessTypeClass> Items = new Dictionary<string, BusinessTypeClass>();

        public BusinessType RegisterBusinessType(string pUri, string pName)
        {
            if (Items.ContainsKey(pUri)) throw new InvalidOperationException("Business type already registered");
            return Items[pUri] = new BusinessTypeClass { Uri = pUri, Name = pName };
        }

        public void UnRegisterBusinessType(string pUri) => Items.Remove(pUri);

        public BusinessTypeClass Find(string uri) => uri != null && Items.TryGetValue(uri, out var type) ? type : null;
    }

    public partial class BusinessTypeClass : BusinessType, DataContainerDefinition, BusinessTypeVariations
    {
        public string Uri, Name;
        public readonly CustomPropertiesDefinitionClass Properties = new CustomPropertiesDefinitionClass();
        public readonly Dictionary<string, string> VariationIcons = new Dictionary<string, string>();

        public MmDataContainerType DataContainerType { get; set; } = MmDataContainerType.mmDataContainerTypeNone;
        public DataContainerDefinition DataContainerDefinition => this;
        public CustomPropertiesDefinition CustomPropertiesDefinition => Properties;
        public string IconPath { get; set; }
        public int DisableUiMask { get; set; }
        public BusinessTypeVariations Variations => this;
        public event IBusinessTypeEvents_BusinessTopicAddedEventHandler BusinessTopicAdded;
        public event IBusinessTypeEvents_RefreshEventHandler Refresh;

        public BusinessTypeVariation AddVariation(string pUri, string pIconPath)
        {
            VariationIcons[pUri] = pIconPath;
            return new BusinessTypeVariationClass();
        }

        internal void RaiseBusinessTopicAdded(Document document, Topic topic) => BusinessTopicAdded?.Invoke(document, topic);
        internal void RaiseRefresh(Document document, Topic topic) => Refresh?.Invoke(document, topic);
    }

    public class BusinessTypeVariationClass : BusinessTypeVariation { }

    public class CustomPropertiesDefinitionClass : CustomPropertiesDefinition, CustomPropertyDefinitionCollection
    {
        public readonly List<CustomPropertyDefinitionClass> Items = new List<CustomPropertyDefinitionClass>();

        public CustomPropertyDefinitionCollection CustomPropertyDefinitionCollection => this;
        public event ICustomPropertiesDefinitionEvents_CanShowBasicOrAllPropertiesEventHandler CanShowBasicOrAllProperties;
        public event ICustomPropertiesDefinitionEvents_CanDefinePropertiesEventHandler CanDefineProperties;

        public CustomPropertyDefinition AddCustomPropertyDefinition(string pName, string pDisplayName)
        {
            var definition = new CustomPropertyDefinitionClass { Name = pName, DisplayName = pDisplayName };
            Items.Add(definition);
            return definition;
        }
    }

    public partial class CustomPropertyDefinitionClass : CustomPropertyDefinition
    {
        public string Name, DisplayName;
        public bool Basic { get; set; }
        public bool ReadOnly { get; set; }
    }
}
