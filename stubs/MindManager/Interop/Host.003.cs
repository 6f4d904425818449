// Stand-in for the host's interop assembly: the members part 003 (TelmeTro) calls for its start and ribbon.
namespace Elnerex.MindManager.Interop
{
    public enum MmLicense { mmLicensePublish = 1 }
}
