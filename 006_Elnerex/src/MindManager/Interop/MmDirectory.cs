/*
 * Assigns integer codes 1 through 13 to named directory kinds; since no member is zero, a
 * default-initialized value matches none of them.
 */
namespace Elnerex.MindManager.Interop
{
	/// <summary>
	/// The explicit values keep each code fixed even if members are reordered.
	/// </summary>
	public enum MmDirectory {
		mmDirectoryApplication = 1,
		mmDirectorySystem = 2,
		mmDirectoryMyMaps = 3,
		mmDirectoryTemplates = 4,
		mmDirectoryImages = 5,
		mmDirectoryBackgroundImages = 6,
		mmDirectoryIcons = 7,
		mmDirectoryShapes = 8,
		mmDirectoryMapParts = 9,
		mmDirectoryStyles = 10,
		mmDirectoryMapMarkerLists = 11,
		mmDirectoryMacros = 12,
		mmDirectoryLocal = 13
	}
}
