/*
 * Subclasses FileMigrator without adding or overriding anything, so it behaves exactly like the
 * base.
 */
namespace Autodesk.AutoCAD.CustomMigrator
{
    #region   ------------------  PATFileMigrator ------------------

    public class PATFileMigrator : FileMigrator
    {

    }

    #endregion   ------------------ PATFileMigrator ------------------
}
