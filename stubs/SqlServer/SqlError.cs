// Stands in for the SQL Server database server: an error that goes back to the client as an ERROR token.
using System;

namespace SqlServer
{
    internal class SqlError : Exception
    {
        public int Number;
        public byte Class;
        public byte State;

        public SqlError(int number, string message, byte severity = 16, byte state = 1) : base(message)
        {
            Number = number; Class = severity; State = state;
        }
    }
}
