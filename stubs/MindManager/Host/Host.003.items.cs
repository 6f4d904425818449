// Stand-in for the host: what part 003's items, resources and control strips call. The host's
// resource lists (the people a task can be assigned to) and its registry of control strip types,
// held in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using Elnerex.MindManager.Interop;

namespace Elnerex.MindManager.Host
{
    public partial class ApplicationClass
    {
        public readonly ControlStripTypeRegistryClass ControlStrips = new ControlStripTypeRegistryClass();
        public readonly CustomResourcesManagerClass Resources = new CustomResourcesManagerClass();
    }

    public class ControlStripTypeRegistryClass : ControlStripTypeRegistry
    {
        public readonly Dictionary<string, ControlStripTypeClass> Items = new Dictionary<string, ControlStripTypeClass>();

        public ControlStripType RegisterControlStripType(string pUri, string pIconPath, bool pActive)
        {
            if (Items.ContainsKey(pUri)) throw new InvalidOperationException("Control strip type already registered");
            return Items[pUri] = new ControlStripTypeClass { Uri = pUri, IconPath = pIconPath, Active = pActive };
        }

        public void UnRegisterControlStripType(string pUri) => Items.Remove(pUri);
    }

    public class ControlStripTypeClass : ControlStripType
    {
        public string Uri, IconPath;
        public bool Active;
        public string FriendlyName { get; set; } = "";
    }

    public class CustomResourcesManagerClass : CustomResourcesManager
    {
        public readonly Dictionary<string, CustomResourcesClass> Lists = new Dictionary<string, CustomResourcesClass>();

        public CustomResources RegisterResourceList(string pName, string pDisplayName)
        {
            if (!Lists.ContainsKey(pName)) Lists[pName] = new CustomResourcesClass { Name = pName, DisplayName = pDisplayName };
            return Lists[pName];
        }

        public bool IsResourceListRegistered(string pName) => Lists.ContainsKey(pName);

        public CustomResources GetResourceList(string pName) => Lists.TryGetValue(pName, out var list) ? list : null;
    }

    public class CustomResourcesClass : CustomResources
    {
        public string Name, DisplayName;
        readonly List<CustomResourceClass> _items = new List<CustomResourceClass>();

        public string LoadStatus { get; set; } = "";
        public IEnumerator GetEnumerator() => _items.ToArray().GetEnumerator();
        public bool HasResource(string pResourceId) => GetResource(pResourceId) != null;
        public CustomResource GetResource(string pResourceId) => _items.Find(r => r.ResourceId == pResourceId);

        public CustomResource AddResource(string pResourceId, string pDisplayName)
        {
            var resource = new CustomResourceClass(pResourceId) { DisplayName = pDisplayName };
            _items.Add(resource);
            return resource;
        }

        public void RemoveResource(string pResourceId) => _items.RemoveAll(r => r.ResourceId == pResourceId);
    }

    public class CustomResourceClass : CustomResource
    {
        public CustomResourceClass(string id) { ResourceId = id; }
        public string ResourceId { get; }
        public string DisplayName { get; set; } = "";
        public string Email { get; set; } = "";
    }
}
