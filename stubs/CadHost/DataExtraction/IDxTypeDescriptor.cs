// Stand-in for the CAD system: a type of object that an extraction found (a block, an entity class).
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxTypeDescriptor
    {
        /// <summary>The class of the objects (BlockReference for a block).</summary>
        Type Type { get; }

        /// <summary>True when objects of the type were found in the drawings; false for a block that is only defined.</summary>
        bool IsInUse { get; }

        IEnumerable<IDxPropertyDescriptor> Properties { get; }

        /// <summary>The properties by their global names.</summary>
        IEnumerable<KeyValuePair<string, IDxPropertyDescriptor>> PropertyMap { get; }

        string DisplayName { get; }

        string GlobalName { get; }
    }
}
