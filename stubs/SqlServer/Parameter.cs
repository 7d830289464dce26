// Stands in for the SQL Server database server: one parameter of an RPC request, or one declared by a procedure.
namespace SqlServer
{
    internal class Parameter
    {
        public string Name;
        public bool Output;
        public TdsType Type;
        public object Value;
        public string TypeName;
    }
}
