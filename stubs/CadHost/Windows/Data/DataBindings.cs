// Stand-in for the CAD system: the application's data that its user interface binds to.
namespace Autodesk.AutoCAD.Windows.Data
{
    public sealed class DataBindings
    {
        internal DataBindings()
        {
        }

        public SystemVariables SystemVariables { get; } = new SystemVariables();
    }
}
