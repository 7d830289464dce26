// Stand-in for the CAD system: the callback that opens the block editor's settings.
namespace Autodesk.AutoCAD.Internal.Windows
{
    public delegate void InvokeBESettings();
}
