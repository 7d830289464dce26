/*
 * Reports one material library migration with source and target paths; IsMigrated starts false.
 */
namespace Autodesk.AutoCAD.CustomMigrator
{
    public class MatLibMigrationResult
    {
        public bool IsMigrated { get; set; }
        public string SourceLib { get; set; }
        public string TargetLib { get; set; }

        public MatLibMigrationResult()
        {
            this.IsMigrated = false;
        }
    }
}
