// Stand-in for the CAD system: type codes of the values passed to LISP functions.
namespace Autodesk.AutoCAD.Runtime
{
    public enum LispDataType : short
    {
        Text = 5005,
        ListBegin = 5016,
        ListEnd = 5017,
        Nil = 5019,
        T_atom = 5021
    }
}
