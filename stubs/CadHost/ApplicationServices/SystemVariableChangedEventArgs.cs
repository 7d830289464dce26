// Stand-in for the CAD system: the system variable that has just been set.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public class SystemVariableChangedEventArgs : System.EventArgs
    {
        internal SystemVariableChangedEventArgs(string name, bool changed)
        {
            Name = name;
            Changed = changed;
        }

        public string Name { get; }

        public bool Changed { get; }
    }
}
