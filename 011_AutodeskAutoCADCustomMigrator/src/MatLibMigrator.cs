/*
 * Base for material library migrators, holding source and target product registry roots and a log
 * helper built from the given logger.
 */
namespace Autodesk.AutoCAD.CustomMigrator
{
    public class MatLibMigrator : Logable
    {
        protected string SrcProductRegRoot { get; set; }

        protected string TargetProductRegRoot { get; set; }

        public MatLibMigrator(string srcProductRegRoot, string dstProductRegRoot, IXmlLog logger)
            : base(logger)
        {
            this.SrcProductRegRoot = srcProductRegRoot;
            this.TargetProductRegRoot = dstProductRegRoot;
        }
    }
}
