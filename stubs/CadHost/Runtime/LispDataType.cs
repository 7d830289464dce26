// Stand-in for the CAD system: type codes of the values passed to and from LISP functions.
namespace Autodesk.AutoCAD.Runtime
{
    public enum LispDataType : short
    {
        Double = 5001,
        Int16 = 5003,
        Text = 5005,
        Int32 = 5010,
        ListBegin = 5016,
        ListEnd = 5017,
        Nil = 5019,
        T_atom = 5021
    }
}
