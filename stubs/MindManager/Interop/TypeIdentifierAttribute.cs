// Stand-in for the host's interop assembly: the parts mark their interop copies [TypeIdentifier] as embedded types;
// compiled here into one shared assembly, this attribute takes the place of the system one so they stay ordinary types.
using System;

namespace Elnerex.MindManager.Interop
{
    [AttributeUsage(AttributeTargets.Interface | AttributeTargets.Enum | AttributeTargets.Delegate | AttributeTargets.Struct, Inherited = false)]
    public sealed class TypeIdentifierAttribute : Attribute
    {
        public TypeIdentifierAttribute() { }
        public TypeIdentifierAttribute(string scope, string identifier) { }
    }
}
