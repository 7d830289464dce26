// Stand-in for the CAD system: a type of object found by a scan, with its properties.
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DataExtraction
{
    internal sealed class DxTypeDescriptor : IDxTypeDescriptor
    {
        internal DxTypeDescriptor(Type type, string name)
        {
            Type = type;
            GlobalName = DisplayName = name;
        }

        public Type Type { get; }

        public bool IsInUse { get; set; }

        internal List<IDxPropertyDescriptor> PropertyList { get; } = new List<IDxPropertyDescriptor>();

        public IEnumerable<IDxPropertyDescriptor> Properties => PropertyList;

        public IEnumerable<KeyValuePair<string, IDxPropertyDescriptor>> PropertyMap
            => PropertyList.ConvertAll(p => new KeyValuePair<string, IDxPropertyDescriptor>(p.GlobalName, p));

        public string DisplayName { get; }

        public string GlobalName { get; }
    }
}
