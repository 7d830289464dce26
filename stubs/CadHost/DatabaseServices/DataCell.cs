// Stand-in for the CAD system: a typed value of a table cell.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DataCell
    {
        public CellType Type { get; private set; }

        public object Value { get; private set; }

        public void SetInteger(int value) => (Type, Value) = (CellType.Integer, value);

        public void SetDouble(double value) => (Type, Value) = (CellType.Double, value);

        public void SetString(string value) => (Type, Value) = (CellType.CharPtr, value);
    }
}
