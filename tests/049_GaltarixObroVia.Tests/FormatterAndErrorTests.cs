/*
 * Checks how column values become SQL literals for SQL Server and DB2, and how SQL Server provider
 * exceptions become the layer's exception with an error enum. SqlError builds a real SqlException
 * by reflection and Raised captures what a call throws. Each mapping test passes a chosen server
 * error number through Raise or RaiseIfNotNetworkIOError and inspects the exception that comes
 * out, or that none comes out.
 */
using System;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using Galtarix.IObroVia;
using Xunit;

namespace Galtarix.ObroVia.Tests
{
    /// <summary>SQL literals per database system, and provider errors mapped to ObroViaErrorEnum.</summary>
    public class FormatterAndErrorTests
    {
        [Fact]
        public void ColumnValues_AreFormattedAsTheLiteralsOfEachDatabase()
        {
            DorvolinColumnValues oValues = new DorvolinColumnValues();
            oValues.AddValue("Batch", "Name", "O'Brien");
            oValues.AddValue("Batch", "Done", true);
            oValues.AddValue("Batch", "Created", new DateTime(2001, 2, 3, 4, 5, 6));
            // Name below still formats as O'Brien.
            oValues.AddValue("Batch", "Name", "ignored: the first value added wins");

            var oMsSql = new Dbms.MsSql.FormatterHelper();
            var oDb2 = new Dbms.IbmDb2.FormatterHelper();

            // SQL Server doubles the apostrophe inside an N-prefixed literal; DB2 instead closes
            // the literal and joins a quoted single apostrophe with ||.
            Assert.Equal("N'O''Brien'", oValues.Format("Batch", "Name", null, oMsSql));
            Assert.Equal("N'O' || '''' || N'Brien'", oValues.Format("Batch", "Name", null, oDb2));
            // A true boolean becomes 1; Format writes date-times to the second, DB2 adding six
            // fractional digits, while FormatTimeStamp on SQL Server gives three.
            Assert.Equal("1", oValues.Format("Batch", "Done", null, oMsSql));
            Assert.Equal("'2001-02-03 04:05:06'", oValues.Format("Batch", "Created", null, oMsSql));
            Assert.Equal("'2001-02-03 04:05:06.000000'", oValues.Format("Batch", "Created", null, oDb2));
            // A column without a value takes the default; a missing default is NULL.
            Assert.Equal("42", oValues.Format("Batch", "Priority", 42, oMsSql));
            Assert.Equal("NULL", oValues.Format("Batch", "Priority", null, oMsSql));
            Assert.Equal("'2001-02-03 04:05:06.000'", oValues.FormatTimeStamp("Batch", "Created", null, null, oMsSql));
            // Column names come back without quoting.
            Assert.Equal("Value", oMsSql.FormatColumnName("Value"));
        }

        /// <summary>A SqlException with the given error number, as the provider raises it.</summary>
        private static SqlException SqlError(int nNumber)
        {
            // SqlError, SqlErrorCollection and SqlException have no public constructors, so the
            // shortest non-public SqlError constructor is taken and filled by parameter type:
            // every int gets the error number, a byte 16, a string "error N", a uint 0, anything
            // else null.
            ConstructorInfo oErrorCtor = typeof(System.Data.SqlClient.SqlError).GetConstructors(BindingFlags.NonPublic | BindingFlags.Instance)
                .OrderBy(c => c.GetParameters().Length).First();
            object[] aoArgs = oErrorCtor.GetParameters().Select(p =>
                p.ParameterType == typeof(int) ? (object)nNumber :
                p.ParameterType == typeof(byte) ? (object)(byte)16 :
                p.ParameterType == typeof(string) ? "error " + nNumber :
                p.ParameterType == typeof(uint) ? (object)0u : null).ToArray();
            SqlErrorCollection oErrors = (SqlErrorCollection)Activator.CreateInstance(typeof(SqlErrorCollection), true);
            typeof(SqlErrorCollection).GetMethod("Add", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(oErrors, new[] { oErrorCtor.Invoke(aoArgs) });
            // CreateException is the provider's internal factory taking the error collection and a
            // server version string, so the exception's Number is nNumber.
            return (SqlException)typeof(SqlException).GetMethod("CreateException", BindingFlags.NonPublic | BindingFlags.Static, null, new[] { typeof(SqlErrorCollection), typeof(string) }, null)
                .Invoke(null, new object[] { oErrors, "11.0" });
        }

        private static ObroViaException Raised(Action fnRaise)
        {
            // Fails the test if nothing is thrown or the exception is not an ObroViaException;
            // otherwise returns it typed as one.
            return Assert.IsAssignableFrom<ObroViaException>(Record.Exception(fnRaise));
        }

        [Theory]
        [InlineData(1222, ObroViaErrorEnum.eDatabase_Operation_General_LockTimeout)]
        [InlineData(1205, ObroViaErrorEnum.eDatabase_Operation_General_NetworkIOProblem)]
        [InlineData(208, ObroViaErrorEnum.ErrExecute)]
        public void MsSqlException_MapsTheServerErrorNumber(int nNumber, ObroViaErrorEnum eExpected)
        {
            // 1222 and 1205 map to their own codes, while for 208 the result is the ErrExecute
            // passed in; either way the message holds the number in brackets, for example (208).
            ObroViaException oException = Raised(() => Dbms.MsSql.MsSqlException.Raise(ObroViaErrorEnum.ErrExecute, SqlError(nNumber)));
            Assert.Equal("Galtarix.ObroVia.Dbms.MsSql.MsSqlException", oException.GetType().FullName);
            Assert.Equal(eExpected, oException.ObroViaError);
            Assert.Contains("(" + nNumber + ")", oException.Message);
        }

        [Fact]
        public void MsSqlException_ErrorCodeAndPassThroughRules()
        {
            // Part 046 masks ErrorCode with 0xFFFF and compares with 0xFDA for a database in use.
            ObroViaException oInUse = Raised(() => Dbms.MsSql.MsSqlException.Raise(ObroViaErrorEnum.ErrExecute, SqlError(3702)));
            // With 3702 the low 16 bits of ErrorCode are 0xFDA, that is 4058.
            Assert.Equal(0xFDA, oInUse.ErrorCode & 0xFFFF);
            // An exception of the layer is passed on unchanged, not mapped again.
            Assert.Same(oInUse, Raised(() => Dbms.MsSql.MsSqlException.Raise(ObroViaErrorEnum.ErrCommitTransaction, oInUse)));
            // Network errors are swallowed so the caller can retry; others are raised.
            Dbms.MsSql.MsSqlException.RaiseIfNotNetworkIOError(ObroViaErrorEnum.ErrExecute, SqlError(10054));
            // 10054 returns without throwing, but 2601 is raised as a duplicate key.
            Assert.Equal(ObroViaErrorEnum.eDatabase_Operation_General_DuplicateKey,
                Raised(() => Dbms.MsSql.MsSqlException.RaiseIfNotNetworkIOError(ObroViaErrorEnum.ErrExecute, SqlError(2601))).ObroViaError);
            // Any other exception keeps the caller's code.
            Assert.Equal(ObroViaErrorEnum.ErrGetDataReader,
                Raised(() => Dbms.MsSql.MsSqlException.Raise(ObroViaErrorEnum.ErrGetDataReader, new InvalidOperationException("closed"))).ObroViaError);
        }
    }
}
