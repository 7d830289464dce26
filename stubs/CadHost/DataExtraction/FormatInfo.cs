// Stand-in for the CAD system: the format of a report column's values.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public struct FormatInfo
    {
        public DataType DataType;

        public UnitType UnitType;

        /// <summary>A .NET format string ("" for none).</summary>
        public string Format;
    }
}
