// Stand-in for the host's interop assembly: the members part 003's map parts and their refresh call.
using System.Collections;

namespace Elnerex.MindManager.Interop
{
    public partial interface BusinessTopic
    {
        void Refresh();
        void ConvertToRegular();
    }

    public partial interface BusinessTypeVariations
    {
        void RemoveAll();
    }

    public partial interface DataContainerDefinition
    {
        event IDataContainerDefinitionEvents_StartEditorEventHandler StartEditor;
    }

    public partial interface CustomPropertyDefinition
    {
        CustomPropertyFormat Format { get; }
    }

    public partial interface CustomPropertyFormat
    {
        MmCustomPropertyFormatType FormatType { get; set; }
        void AddListOption(string option);
        int GetListOptionCount();
        string GetListOption(int index);
    }

    public partial interface CustomPropertyCollection
    {
        void RemoveCustomProperty(string uri);
    }

    public partial interface DataContainer
    {
        void InsertCustomProperties();
    }

    public partial interface Hyperlinks : IEnumerable
    {
        int Count { get; }
        void Remove(int index);
    }

    public partial interface MapMarkerGroups
    {
        MapMarkerGroup AddTextLabelMarkerGroup(string name);
    }

    public partial interface Notes
    {
        bool ReadOnly { get; set; }
        string TextRTF { get; set; }
    }

    public partial interface Task
    {
        bool StartDateReadOnly { get; set; }
        bool DueDateReadOnly { get; set; }
        bool DurationReadOnly { get; set; }
        bool EffortReadOnly { get; set; }
        bool CompleteReadOnly { get; set; }
        double DurationInHours { get; set; }
        void SetEffort(MmDurationUnit unit, int value);
    }

    public partial interface Shape
    {
        void SetAutomatic();
    }

    public partial interface TextFont
    {
        bool Bold { get; set; }
    }

    public partial interface TextLabels
    {
        bool ContainsTextLabel(string label);
        void AddTextLabel(string label, bool autoCreate);
        void RemoveTextLabel(string label);
    }

    public partial interface Title
    {
        string Text { get; set; }
        string TextRTF { get; }
        void InsertText(int position, string text);
        void InsertTextRTF(int position, string rtf);
    }
}
