// Stand-in for the CAD system: a parameter's property as a block properties table column sees it (name,
// type, value set and the parameter object).
using System;
using Autodesk.AutoCAD.Internal.DatabaseServices;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public interface IParameter : IDisposable
    {
        string Name { get; }

        string Description { get; }

        DwgDataType DataType { get; }

        bool Angular { get; }

        /// <summary>Null when the property's values are free.</summary>
        ParameterValueSet ValueSet { get; }

        DBObject ParameterObject { get; }
    }
}
