// Stand-in for the CAD system: a runtime class: the managed type that it describes.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    public sealed class RXClass
    {
        internal RXClass(Type type)
        {
            Type = type;
        }

        internal Type Type { get; }

        public string Name => Type.Name;

        public bool IsDerivedFrom(RXClass other)
        {
            return other.Type.IsAssignableFrom(Type);
        }
    }
}
