// Stand-in for the CAD system: the system variables by name (SystemObjects.Variables).
namespace Autodesk.AutoCAD.Runtime
{
    public sealed class Variables
    {
        internal Variables()
        {
        }

        /// <summary>The variable of the name; one the host doesn't have holds no value.</summary>
        public Variable this[string name] => new Variable(name);
    }
}
