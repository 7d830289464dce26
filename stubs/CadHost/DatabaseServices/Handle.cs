// Stand-in for the CAD system: the handle of a database object, a number written in hexadecimal.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct Handle
    {
        public Handle(long value)
        {
            Value = value;
        }

        internal long Value { get; }

        public override string ToString()
        {
            return Value.ToString("X");
        }
    }
}
