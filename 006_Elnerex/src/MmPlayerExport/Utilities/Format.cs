/*
 * Codes five output formats from zero, so Mmap is the default value.
 */
namespace Elnerex.MmPlayerExport.Utilities {
    public enum Format {
        Mmap = 0,
        Xmmap = 1,
        CanonicalXml = 2,
        Swf = 3,
        Pdf = 4
    }
}
