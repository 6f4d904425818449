// Stand-in for the host's interop assembly: the members part 002 calls.
namespace Elnerex.MindManager.Interop
{
    public delegate void ICustomPropertiesDefinitionEvents_CanShowBasicOrAllPropertiesEventHandler(out bool pCanShowBasicOrAllProperties);
    public delegate void ICustomPropertiesDefinitionEvents_CanDefinePropertiesEventHandler(out bool pCanDefineProperties);

    public partial interface Application
    {
        Documents VisibleDocuments { get; }
        string this[MmDirectory directory] { get; }
    }

    public partial interface Document
    {
        MmViewMode ActiveViewMode { get; }
    }

    public partial interface Selection
    {
        bool IsMultiple { get; }
        bool IsValid { get; }
        void Set(object pObject);
    }

    public partial interface Range
    {
        int Count { get; }
        object this[int index] { get; }
    }

    public partial interface Hyperlink
    {
        string Address { get; }
        bool Absolute { get; set; }
        void Delete();
    }

    public partial interface BusinessTopic
    {
        string BusinessTypeUri { get; set; }
        string BusinessTypeVariationUri { get; set; }
    }

    public partial interface BusinessTypeRegistry
    {
        BusinessType RegisterBusinessType(string pUri, string pName);
        void UnRegisterBusinessType(string pUri);
    }

    public partial interface BusinessType
    {
        MmDataContainerType DataContainerType { get; set; }
        DataContainerDefinition DataContainerDefinition { get; }
        string IconPath { get; set; }
        int DisableUiMask { get; set; }
        BusinessTypeVariations Variations { get; }
        event IBusinessTypeEvents_BusinessTopicAddedEventHandler BusinessTopicAdded;
        event IBusinessTypeEvents_RefreshEventHandler Refresh;
    }

    public partial interface BusinessTypeVariations
    {
        BusinessTypeVariation AddVariation(string pUri, string pIconPath);
    }

    public partial interface BusinessTypeVariation { }

    public partial interface DataContainerDefinition
    {
        CustomPropertiesDefinition CustomPropertiesDefinition { get; }
    }

    public partial interface CustomPropertiesDefinition
    {
        CustomPropertyDefinitionCollection CustomPropertyDefinitionCollection { get; }
        event ICustomPropertiesDefinitionEvents_CanShowBasicOrAllPropertiesEventHandler CanShowBasicOrAllProperties;
        event ICustomPropertiesDefinitionEvents_CanDefinePropertiesEventHandler CanDefineProperties;
    }

    public partial interface CustomPropertyDefinitionCollection
    {
        CustomPropertyDefinition AddCustomPropertyDefinition(string pName, string pDisplayName);
    }

    public partial interface CustomPropertyDefinition
    {
        bool Basic { get; set; }
        bool ReadOnly { get; set; }
    }

    public partial interface DataContainer
    {
        bool Visible { get; set; }
    }

    public partial interface CustomProperties
    {
        object GetCustomPropertyValue(string pName);
        void SetCustomPropertyValue(string pName, object pValue);
    }
}
