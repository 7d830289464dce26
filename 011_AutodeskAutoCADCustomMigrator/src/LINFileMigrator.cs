/*
 * A file migrator that uses the inherited merge and copy behaviour unchanged.
 */
namespace Autodesk.AutoCAD.CustomMigrator
{
    public class LINFileMigrator : FileMigrator
    {
        public LINFileMigrator() { }
    }
}
