// Stand-in for the CAD system: a transaction that opens and closes objects one by one; the stand-in's works as a transaction.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class OpenCloseTransaction : Transaction
    {
        internal OpenCloseTransaction(TransactionManager manager)
            : base(manager)
        {
        }
    }
}
