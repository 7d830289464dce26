// Stands in for the interop assembly of the Jet Replication Objects (JRO) COM library: the JetEngine
// object that compacts an Access database. Jet exists only on Windows; here the type lets the Access
// back end build, and creating "JRO.JetEngine" fails as it does where JRO is not installed.
namespace Galtarix.MSJRO.Interop
{
    public interface JetEngine
    {
        void CompactDatabase(string SourceConnection, string Destconnection);
    }
}
