/*
 * A material library migrator bound to source and target registry roots that adds no behaviour.
 */
namespace Autodesk.AutoCAD.CustomMigrator
{
    using XmlNode = System.Xml.XmlNode;

    public class UserMatLibMigrator : MatLibMigrator
    {
        public UserMatLibMigrator(string srcProductRegRoot, string dstProductRegRoot, IFileLog logger)
            : base(srcProductRegRoot, dstProductRegRoot, logger)
        {
        }
    }
}
