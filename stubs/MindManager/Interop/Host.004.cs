// Stand-in for the host's interop assembly: the members part 004 calls.
using System;
using System.Collections;

namespace Elnerex.MindManager.Interop
{
    public partial interface Application
    {
        Options Options { get; }
        FileDialog GetFileDialog(MmFileDialogType type);
    }

    public partial interface Selection
    {
        bool this[Topic pTopic] { get; }
    }

    public partial interface ExternalDocument
    {
        bool IsLoading { get; }
    }

    public partial interface Calendar
    {
        int WorkHours { get; }
    }

    public partial interface Options
    {
        bool ShowEffort { get; }
    }

    public partial interface Task
    {
        bool IsValid { get; }
        bool IsEmpty { get; }
        bool HasStartDate { get; }
        DateTime StartDate { get; set; }
        bool HasDueDate { get; }
        DateTime DueDate { get; set; }
        bool HasEffort { get; }
        string Resources { get; set; }
        bool Milestone { get; }
        int GetDuration(MmDurationUnit unit);
        int GetEffort(MmDurationUnit unit);
    }

    public partial interface DataContainer
    {
        MmDataContainerType DataContainerType { get; }
        CustomProperties CustomProperties { get; }
    }

    public partial interface CustomProperties
    {
        CustomPropertyCollection CustomPropertyCollection { get; }
    }

    public partial interface CustomPropertyCollection : IEnumerable
    {
        int Count { get; }
    }

    public partial interface CustomProperty : ICustomProperty { }

    public partial interface FileDialog
    {
        string Title { get; set; }
        FileDialogFilters Filters { get; }
        string InitialFileName { get; set; }
        string Item { get; }
        int Show();
    }

    public partial interface FileDialogFilters
    {
        int Count { get; }
        FileDialogFilter this[int index] { get; }
        void Delete(int index);
    }

    public partial interface FileDialogFilter
    {
        string Extensions { get; }
    }
}
