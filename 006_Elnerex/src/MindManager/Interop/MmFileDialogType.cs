/*
 * Codes four file dialog kinds, from open to folder picker, as 1 to 4.
 */
namespace Elnerex.MindManager.Interop
{
	public enum MmFileDialogType {
		mmFileDialogOpen = 1,
		mmFileDialogSaveAs = 2,
		mmFileDialogFilePicker = 3,
		mmFileDialogFolderPicker = 4
	}
}
