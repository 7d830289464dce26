/*
 * Builds a ProfileMigrator from the migration XML text through an instance method.
 */
namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// ProfileMigratorFactory factory class
    /// </summary>
    public class ProfileMigratorFactory
    {
        public ProfileMigrator CreateProfileMigrator(string migratorXmlText)
        {
            return new ProfileMigrator(migratorXmlText);
        }
    }
}
