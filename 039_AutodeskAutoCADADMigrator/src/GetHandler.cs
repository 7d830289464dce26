/*
 * Delegate type that maps a source object to another object.
 */
namespace Autodesk.AutoCAD.ADMigrator
{
    internal delegate object GetHandler(object source);
}
