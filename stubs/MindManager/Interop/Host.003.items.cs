// Stand-in for the host's interop assembly: the members part 003's items, resources and control strips call.
using System.Collections;

namespace Elnerex.MindManager.Interop
{
    public partial interface ControlStripTypeRegistry
    {
        ControlStripType RegisterControlStripType(string pUri, string pIconPath, bool pActive);
        void UnRegisterControlStripType(string pUri);
    }

    public partial interface ControlStripType
    {
        string FriendlyName { get; set; }
    }

    public partial interface CustomResourcesManager
    {
        CustomResources RegisterResourceList(string pName, string pDisplayName);
        bool IsResourceListRegistered(string pName);
        CustomResources GetResourceList(string pName);
    }

    public partial interface CustomResources : IEnumerable
    {
        string LoadStatus { get; set; }
        bool HasResource(string pResourceId);
        CustomResource GetResource(string pResourceId);
        CustomResource AddResource(string pResourceId, string pDisplayName);
        void RemoveResource(string pResourceId);
    }

    public partial interface CustomResource
    {
        string ResourceId { get; }
        string DisplayName { get; set; }
        string Email { get; set; }
    }
}
