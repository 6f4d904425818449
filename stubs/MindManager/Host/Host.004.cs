// Stand-in for the host: what part 004 calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public partial class ApplicationClass
    {
        readonly OptionsClass _options = new OptionsClass();

        public Options Options => _options;
        public Interop.FileDialog GetFileDialog(MmFileDialogType type) => new FileDialogClass(type);
    }

    public class OptionsClass : Options
    {
        public bool ShowEffort { get; set; }
    }

    public partial class SelectionClass
    {
        public bool this[Topic pTopic] => Contains(pTopic);
    }

    public partial class TopicClass
    {
        /// <summary>The topic's custom properties: its data container.</summary>
        public readonly CustomPropertiesClass Properties = new CustomPropertiesClass();
    }

    /// <summary>A map held in memory is never loading.</summary>
    public class ExternalDocumentClass : ExternalDocument
    {
        public bool IsLoading => false;
    }

    public class CalendarClass : Calendar
    {
        public int WorkHours { get; set; } = 8;
    }

    /// <summary>A topic's task info; Complete is -1 while no progress is set.</summary>
    public partial class TaskClass : Task
    {
        public bool IsValid => true;
        public bool IsEmpty => Priority == MmTaskPriority.mmTaskPriorityNone && Complete < 0 && !HasStartDate && !HasDueDate && !HasEffort && string.IsNullOrEmpty(Resources) && !Milestone;
        MmTaskPriority _priority;
        int _complete = -1;
        DateTime _startDate, _dueDate;
        string _resources = "";

        /// <summary>What the host does when task info changes: its topic's object modified event.</summary>
        internal Action Modified = () => { };
        void Set<T>(ref T field, T value) { if (!Equals(field, value)) { field = value; Modified(); } }
        public MmTaskPriority Priority { get => _priority; set => Set(ref _priority, value); }
        public int Complete { get => _complete; set => Set(ref _complete, value); }
        public bool HasStartDate => StartDate != DateTime.MinValue;
        public DateTime StartDate { get => _startDate; set => Set(ref _startDate, value); }
        public bool HasDueDate => DueDate != DateTime.MinValue;
        public DateTime DueDate { get => _dueDate; set => Set(ref _dueDate, value); }
        public bool HasEffort => EffortMinutes > 0;
        public int EffortMinutes { get; set; }
        public string Resources { get => _resources; set => Set(ref _resources, value); }
        public bool Milestone { get; set; }

        /// <summary>Start to due, both days counted, each of eight working hours.</summary>
        public int GetDuration(MmDurationUnit unit) => ((DueDate.Date - StartDate.Date).Days + 1) * 8 * 60 / Minutes(unit);
        public int GetEffort(MmDurationUnit unit) => EffortMinutes / Minutes(unit);

        /// <summary>
        /// Units are converted at fixed rates in this stub: eight-hour days, five-day weeks and
        /// twenty-day months. CalendarClass.WorkHours is never read. For example, SetEffort with 2
        /// weeks stores 2 × 5 × 8 × 60 = 4800 minutes.
        /// </summary>
        static int Minutes(MmDurationUnit unit) => unit == MmDurationUnit.mmDurationUnitMinute ? 1 : unit == MmDurationUnit.mmDurationUnitHour ? 60
            : 8 * 60 * (unit == MmDurationUnit.mmDurationUnitWeek ? 5 : unit == MmDurationUnit.mmDurationUnitMonth ? 20 : 1);
    }

    public partial class CustomPropertiesClass : DataContainer, CustomProperties, CustomPropertyCollection
    {
        public readonly List<CustomPropertyClass> Items = new List<CustomPropertyClass>();

        public MmDataContainerType DataContainerType => MmDataContainerType.mmDataContainerTypeCustomProperties;
        public CustomProperties CustomProperties => this;
        public CustomPropertyCollection CustomPropertyCollection => this;
        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.ToArray().GetEnumerator();
        public bool Visible { get; set; } = true;

        public object GetCustomPropertyValue(string pName) => (Items.Find(p => p.CustomPropertyName == pName) ?? throw new ArgumentException("No custom property " + pName)).Value;

        public void SetCustomPropertyValue(string pName, object pValue)
        {
            var property = Items.Find(p => p.CustomPropertyName == pName);
            if (property == null) Add(pName, pValue); else property.Value = pValue;
        }

        public CustomPropertyClass Add(string name, object value, bool basic = true)
        {
            var property = new CustomPropertyClass { CustomPropertyName = name, Value = value, Basic = basic };
            Items.Add(property);
            return property;
        }
    }

    public class CustomPropertyClass : CustomProperty
    {
        public string Uri { get; } = System.Guid.NewGuid().ToString();
        public string CustomPropertyName { get; set; }
        public object Value { get; set; }
        public bool Basic { get; set; }
        public CustomPropertyFormat CustomPropertyFormat { get; } = new CustomPropertyFormatClass();
        public bool ReadOnly { get; set; }
        public string DisplayValue => Convert.ToString(Value);
    }

    /// <summary>The host's file dialog, shown as a WinForms dialog; it offers the file types the host saves.</summary>
    public class FileDialogClass : Interop.FileDialog, FileDialogFilters
    {
        readonly MmFileDialogType _type;
        readonly List<FileDialogFilterClass> _filters = new List<FileDialogFilterClass>
        {
            new FileDialogFilterClass("Map", "*.mmap"), new FileDialogFilterClass("Text (comma separated)", "*.csv"), new FileDialogFilterClass("All files", "*.*")
        };

        public FileDialogClass(MmFileDialogType type) { _type = type; }

        public string Title { get; set; }
        public string InitialFileName { get; set; } = "";
        public string Item { get; private set; } = "";
        public FileDialogFilters Filters => this;
        public int Count => _filters.Count;
        FileDialogFilter FileDialogFilters.this[int index] => _filters[index - 1];
        public void Delete(int index) => _filters.RemoveAt(index - 1);

        /// <summary>Nonzero when the user accepted a file; Item is then its path.</summary>
        public int Show()
        {
            using (var dialog = _type == MmFileDialogType.mmFileDialogSaveAs ? new SaveFileDialog() : (System.Windows.Forms.FileDialog)new OpenFileDialog())
            {
                dialog.Title = Title;
                dialog.Filter = string.Join("|", _filters.Select(f => f.Description + " (" + f.Extensions + ")|" + f.Extensions));
                dialog.InitialDirectory = System.IO.Path.GetDirectoryName(InitialFileName);
                dialog.FileName = System.IO.Path.GetFileName(InitialFileName);
                if (dialog.ShowDialog() != DialogResult.OK) return 0;
                Item = dialog.FileName;
                return 1;
            }
        }
    }

    public class FileDialogFilterClass : FileDialogFilter
    {
        public FileDialogFilterClass(string description, string extensions) { Description = description; Extensions = extensions; }

        public string Description { get; }
        public string Extensions { get; }
    }
}
