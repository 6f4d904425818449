namespace Elnerex.MmExcelExportAddIn {
    using System.Globalization;
    using System.Resources;

    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings and images (MmExcelExportAddIn.resx).
    /// </summary>
    internal class MmExcelExportAddIn {

        private static ResourceManager resourceMan;

        private static CultureInfo resourceCulture;

        internal MmExcelExportAddIn() {
        }

        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        internal static ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new ResourceManager("Elnerex.MmExcelExportAddIn.MmExcelExportAddIn", typeof(MmExcelExportAddIn).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        internal static CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        internal static string SendToExcelCommandCaption {
            get { return ResourceManager.GetString("SendToExcelCommandCaption", resourceCulture); }
        }

        internal static string SendToExcelCommandToolTip {
            get { return ResourceManager.GetString("SendToExcelCommandToolTip", resourceCulture); }
        }

        internal static string ExportMapDialogTitle {
            get { return ResourceManager.GetString("ExportMapDialogTitle", resourceCulture); }
        }

        internal static string ExportBranchDialogTitle {
            get { return ResourceManager.GetString("ExportBranchDialogTitle", resourceCulture); }
        }

        internal static string ExportDialogTtile {
            get { return ResourceManager.GetString("ExportDialogTtile", resourceCulture); }
        }

        internal static string LayoutLabelText {
            get { return ResourceManager.GetString("LayoutLabelText", resourceCulture); }
        }

        internal static string OutlineFormattingRadioButtonText {
            get { return ResourceManager.GetString("OutlineFormattingRadioButtonText", resourceCulture); }
        }

        internal static string TableFormattingRadioButtonText {
            get { return ResourceManager.GetString("TableFormattingRadioButtonText", resourceCulture); }
        }

        internal static string PivotFormattingRadioButtonText {
            get { return ResourceManager.GetString("PivotFormattingRadioButtonText", resourceCulture); }
        }

        internal static string OutlineLayoutHelpString {
            get { return ResourceManager.GetString("OutlineLayoutHelpString", resourceCulture); }
        }

        internal static string TableLayoutHelpString {
            get { return ResourceManager.GetString("TableLayoutHelpString", resourceCulture); }
        }

        internal static string PivotLayoutHelpString {
            get { return ResourceManager.GetString("PivotLayoutHelpString", resourceCulture); }
        }

        internal static string MoreOptionsLabelText {
            get { return ResourceManager.GetString("MoreOptionsLabelText", resourceCulture); }
        }

        internal static string MoreButtonText {
            get { return ResourceManager.GetString("MoreButtonText", resourceCulture); }
        }

        internal static string LessButtonText {
            get { return ResourceManager.GetString("LessButtonText", resourceCulture); }
        }

        internal static string HeaderCheckBoxText {
            get { return ResourceManager.GetString("HeaderCheckBoxText", resourceCulture); }
        }

        internal static string TaskInfoCheckBoxText {
            get { return ResourceManager.GetString("TaskInfoCheckBoxText", resourceCulture); }
        }

        internal static string FloatingTopicsCheckBoxText {
            get { return ResourceManager.GetString("FloatingTopicsCheckBoxText", resourceCulture); }
        }

        internal static string CustomPropertiesCheckBoxText {
            get { return ResourceManager.GetString("CustomPropertiesCheckBoxText", resourceCulture); }
        }

        internal static string ExportButtonText {
            get { return ResourceManager.GetString("ExportButtonText", resourceCulture); }
        }

        internal static string CancelButtonText {
            get { return ResourceManager.GetString("CancelButtonText", resourceCulture); }
        }

        internal static string ProgressDialogTitle {
            get { return ResourceManager.GetString("ProgressDialogTitle", resourceCulture); }
        }

        internal static string ProgressDialogTextStage1 {
            get { return ResourceManager.GetString("ProgressDialogTextStage1", resourceCulture); }
        }

        internal static string ProgressDialogTextStage2 {
            get { return ResourceManager.GetString("ProgressDialogTextStage2", resourceCulture); }
        }

        internal static string ProgressDialogTextStage3 {
            get { return ResourceManager.GetString("ProgressDialogTextStage3", resourceCulture); }
        }

        internal static string ProgressDialogTextSucceded {
            get { return ResourceManager.GetString("ProgressDialogTextSucceded", resourceCulture); }
        }

        internal static string ProgressDialogTextFailed {
            get { return ResourceManager.GetString("ProgressDialogTextFailed", resourceCulture); }
        }

        internal static string CloseButtonText {
            get { return ResourceManager.GetString("CloseButtonText", resourceCulture); }
        }

        internal static string OpenButtonText {
            get { return ResourceManager.GetString("OpenButtonText", resourceCulture); }
        }

        internal static string OpenFolderButtonText {
            get { return ResourceManager.GetString("OpenFolderButtonText", resourceCulture); }
        }

        internal static string NodeLevelColumnHeaderFormat {
            get { return ResourceManager.GetString("NodeLevelColumnHeaderFormat", resourceCulture); }
        }

        internal static string PriorityColumnHeader {
            get { return ResourceManager.GetString("PriorityColumnHeader", resourceCulture); }
        }

        internal static string ProgressColumnHeader {
            get { return ResourceManager.GetString("ProgressColumnHeader", resourceCulture); }
        }

        internal static string StartColumnHeader {
            get { return ResourceManager.GetString("StartColumnHeader", resourceCulture); }
        }

        internal static string DueColumnHeader {
            get { return ResourceManager.GetString("DueColumnHeader", resourceCulture); }
        }

        internal static string DurationColumnHeader {
            get { return ResourceManager.GetString("DurationColumnHeader", resourceCulture); }
        }

        internal static string ResourcesColumnHeader {
            get { return ResourceManager.GetString("ResourcesColumnHeader", resourceCulture); }
        }

        internal static string MilestoneColumnHeader {
            get { return ResourceManager.GetString("MilestoneColumnHeader", resourceCulture); }
        }

        internal static string EffortColumnHeader {
            get { return ResourceManager.GetString("EffortColumnHeader", resourceCulture); }
        }

        internal static System.Drawing.Bitmap ExportCSVOutline {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("ExportCSVOutline", resourceCulture); }
        }

        internal static System.Drawing.Bitmap ExportCSVTable {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("ExportCSVTable", resourceCulture); }
        }

        internal static System.Drawing.Bitmap ExportCSVPivot {
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("ExportCSVPivot", resourceCulture); }
        }
    }
}

// ExportToExcelCommand and ProgressDialog import this namespace for the resource class above.
namespace Elnerex.MmExcelExportAddIn.Resources {
}
