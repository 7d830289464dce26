/*
 * Serves an XML file as a small in-memory database. The constructor loads one or two XML files,
 * with their schemas, into a single DataSet. GetDataReader answers SELECT statements, Execute
 * applies UPDATE and DELETE statements to that DataSet, and Close writes it back to the first file
 * when it has changes. Each SQL string goes through a nested SqlStmtTranslator: Input feeds
 * characters to Scanner, Scanner hands tokens to a recursive-descent Parser, the Parser records
 * what it finds in a SymbolTable, and Executor reads that SymbolTable to query or modify the
 * shared DataSet. SELECT filters are copied as raw text for DataTable.Select, while UPDATE and
 * DELETE WHERE clauses are read as key-equality pairs and resolved through a primary-key lookup.
 */
using Galtarix.RENLETEC.Log;
using Galtarix.IObroVia;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace Galtarix.ObroVia.Dbms.Xml
{
    /// <summary>
    /// Implements IDorvolinConnection over a DataSet held in memory for the lifetime of the object.
    /// Nothing reaches disk until Close runs, and most members outside reading and changing rows
    /// throw the not-implemented error.
    /// </summary>
    public class Connection : IDorvolinConnection
    {
        /// <summary>
        /// Loads strXmlFile first. When strXmlFile2 is non-null and non-empty, it reads the second
        /// file into the same DataSet, so both files' tables and rows end up in one place. Only the
        /// first path is kept, so Close writes the combined contents back to strXmlFile alone.
        /// </summary>
        public Connection(string strXmlFile, string strXmlFile2)
        {
            using (KdbLog kl = new KdbLog())
            {
                kl.Assert(null != strXmlFile, "DorvolinXmlConnection constructor precondition\"strXmlFile != null\" not satisfied.");
                m_strXmlFile = strXmlFile;
                m_oDataSet = new DataSet();
                // XmlReadMode.ReadSchema uses the inline schema, which gives each column its
                // declared type. Those types matter later, when FormatValue and the row assignment
                // convert SQL literals and when Rows.Find compares key values.
                m_oDataSet.ReadXml(strXmlFile, XmlReadMode.ReadSchema);
                // The second ReadXml can replace the DataSet name with the one from the second
                // file. The first file's name is saved here and restored afterwards, because
                // Version is derived from that name.
                string dataSetName = m_oDataSet.DataSetName;
                if (null != strXmlFile2 && strXmlFile2.Length > 0)
                {
                    m_oDataSet.ReadXml(strXmlFile2, XmlReadMode.ReadSchema);
                    m_oDataSet.DataSetName = dataSetName;
                }
                // Marks every loaded row Unchanged, so HasChanges is false right after
                // construction. Close then writes only when an UPDATE or DELETE has modified or
                // deleted a row since loading.
                m_oDataSet.AcceptChanges();
            }
        }

        #region IDorvolinConnection Members

        /// <summary>
        /// Returns the first file's path, the same value ConnectionString reports.
        /// </summary>
        public string Name
        {
            get
            {
                return m_strXmlFile;
            }
        }

        /// <summary>
        /// Derives the version from the DataSet name restored in the constructor, compared without
        /// regard to case. "BatchRuntime" gives version 60, "BatchClassDefinition" gives 55, and
        /// any other name, including an empty one, falls back to 50.
        /// </summary>
        public DorvolinVersionEnum Version
        {
            get
            {
                if ("BatchRuntime".Equals(m_oDataSet.DataSetName, StringComparison.OrdinalIgnoreCase))
                {
                    return DorvolinVersionEnum.OBROVIA_VERSION_60;
                }
                else if ("BatchClassDefinition".Equals(m_oDataSet.DataSetName, StringComparison.OrdinalIgnoreCase))
                {
                    return DorvolinVersionEnum.OBROVIA_VERSION_55;
                }
                else
                {
                    return DorvolinVersionEnum.OBROVIA_VERSION_50;
                }
            }
        }

        /// <summary>
        /// Fixed value; this connection has no edition distinction.
        /// </summary>
        public DorvolinEditionEnum Edition
        {
            get
            {
                return DorvolinEditionEnum.OBROVIA_EDITION_DEFAULT;
            }
        }

        /// <summary>
        /// Fixed value identifying the XML connection kind to callers that switch on connection
        /// type.
        /// </summary>
        public DorvolinConnectionTypeEnum ConnectionType
        {
            get
            {
                return DorvolinConnectionTypeEnum.OBROVIA_CONNECTION_XML_1_0;
            }
        }

        public string ConnectionString
        {
            get
            {
                return m_strXmlFile;
            }
            // The path cannot change after construction; assigning a new connection string throws
            // the not-implemented error.
            set
            {
                ThrowNotImplemented();
            }
        }


        /// <summary>
        /// Both accessors throw. The return after the throw in the getter is never reached.
        /// </summary>
        public DorvolinTransactionIsolationLevelEnum TransactionIsolationLevel
        {
            get
            {
                ThrowNotImplemented();
                return DorvolinTransactionIsolationLevelEnum.OBROVIA_TRANSACTIONISOLATIONLEVEL_READUNCOMMITTED;
            }
            set
            {
                ThrowNotImplemented();
            }
        }

        /// <summary>
        /// Reading always yields false. Setting false is accepted and ignored, while setting true
        /// throws the not-implemented error.
        /// </summary>
        public bool TransactionCacheRetryEnabled
        {
            get
            {
                return false;
            }
            set
            {
                // Only enabling the retry is refused, so callers that switch it off
                // unconditionally keep working.
                if (value)
                {
                    ThrowNotImplemented();
                }
            }
        }
        /// <summary>
        /// Throws on read. There is no SQL formatter for this connection.
        /// </summary>
        public IDorvolinSQLFormatterHelper FormatterHelper
        {
            get
            {
                ThrowNotImplemented();
                return null;
            }
        }
        /// <summary>
        /// Reports false. The parser accepts exactly one table after FROM, UPDATE or DELETE FROM.
        /// </summary>
        public bool SupportsJoins
        {
            get
            {
                return false;
            }
        }
        /// <summary>
        /// Reports false, and Repair itself throws the not-implemented error.
        /// </summary>
        public bool SupportsRepair
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// The file is already loaded by the constructor. Init, Open and Create all throw the
        /// not-implemented error instead of opening anything.
        /// </summary>
        public void Init(string strDbPath, bool bExclusive, bool bReadOnly, string strPwd)
        {
            ThrowNotImplemented();
        }

        public void Open()
        {
            ThrowNotImplemented();
        }
        public void Create()
        {
            ThrowNotImplemented();
        }

        /// <summary>
        /// Saves pending changes. It writes the DataSet, including its schema, to the first file
        /// only if HasChanges reports modified, added or deleted rows, and rows that came from the
        /// second file are written into that first file as well.
        /// </summary>
        public void Close()
        {
            using (KdbLog kl = new KdbLog())
            {
                kl.Assert(null != m_strXmlFile, "DorvolinXmlConnection Close method precondition\"m_strXmlFile != null\" not satisfied.");
                // AcceptChanges is not called after writing, so a later Close with the same
                // changes writes the file again. Deleted rows are left out by WriteXml, which is
                // how DELETE statements reach the file.
                if (m_oDataSet.HasChanges())
                {
                    m_oDataSet.WriteXml(m_strXmlFile, XmlWriteMode.WriteSchema);
                }
            }
        }
        /// <summary>
        /// Reports only whether the first file exists on disk. It does not track Close, so it stays
        /// true after Close as long as the file is there, and it turns false if the file is removed
        /// even while the DataSet is still loaded.
        /// </summary>
        public bool IsOpen()
        {
            bool bIsOpen = false;
            FileInfo file = new FileInfo(m_strXmlFile);
            using (KdbLog kl = new KdbLog())
            {
                kl.Assert(null != m_strXmlFile, "DorvolinXmlConnection Close method precondition\"m_strXmlFile != null\" not satisfied.");
                if (file.Exists)
                {
                    bIsOpen = true;
                }
                else
                {
                    bIsOpen = false;
                }


                return bIsOpen;
            }
        }
        public void BeginTransaction()
        {
            // do nothing, don't have transactions
        }
        /// <summary>
        /// Commit and rollback do nothing. Every Execute call has already changed the DataSet, and
        /// RollbackTransaction leaves those changes in place.
        /// </summary>
        public void CommitTransaction()
        {
        }
        public void RollbackTransaction()
        {
        }
        /// <summary>
        /// Always false, consistent with BeginTransaction doing nothing.
        /// </summary>
        public bool IsInTransaction()
        {
            return false;
        }
        /// <summary>
        /// There is no transaction cache, so flushing throws the not-implemented error.
        /// </summary>
        public void FlushTransactionCache()
        {
            ThrowNotImplemented();
        }
        /// <summary>
        /// Parses strSQL with a fresh translator bound to the shared DataSet, then dispatches on
        /// the statement type the parser recorded. UPDATE and DELETE change rows in memory and
        /// return 0, because no affected-row count is computed; the changes reach the file only
        /// through Close.
        /// </summary>
        public int Execute(string strSQL, bool bWantReturn)
        {
            int retInt = 0;
            using (KdbLog kl = new KdbLog())
            {
                kl.Assert(null != strSQL, "DorvolinXmlConnection Execute method precondition\"strSQL != null\" not satisfied.");
                // create an instance of our parser, the sql statement translator
                SqlStmtTranslator oSqlStmtTranslator = new SqlStmtTranslator(strSQL, m_oDataSet);
                // Parse throws on any syntax the grammar rejects, including every INSERT, before
                // dispatch. A malformed SELECT therefore reports the parser's error rather than
                // the result-set error below.
                oSqlStmtTranslator.Parse();

                if (oSqlStmtTranslator.Symbols.StatementType == SqlStmtTranslator.SymbolTable.StmtTypeEnum.StmtUpdate)
                {
                    oSqlStmtTranslator.Exec.UpdateDataSet();
                    retInt = 0;
                }
                else if (oSqlStmtTranslator.Symbols.StatementType == SqlStmtTranslator.SymbolTable.StmtTypeEnum.StmtDelete)
                {
                    // DELETE only marks rows deleted in memory; HasChanges turns true so that
                    // Close will rewrite the file.
                    oSqlStmtTranslator.Exec.DeleteFromDataSet();
                    retInt = 0;
                }
                else if (oSqlStmtTranslator.Symbols.StatementType == SqlStmtTranslator.SymbolTable.StmtTypeEnum.StmtInsert)
                {
                    oSqlStmtTranslator.Exec.InsertRowIntoDataSet();
                    retInt = 0;
                }
                else
                {
                    // just throw an exception, we don't support select statements here.
                    // should have used GetDataReader()
                    Exception e = new Exception();
                    // A SELECT reaches this branch after a successful parse and is refused here,
                    // because results can only be returned through GetDataReader.
                    throw new ObroViaException(
                        ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                        "",
                        e.Source,
            e.StackTrace);
                }
            }
            return retInt;
        }
        public int ExecuteStoredProc(string strName, IDorvolinParameterList oParameterList, bool bWantReturn, bool bExplicitLocking)
        {
            ThrowNotImplemented();
            return 0;
        }
        public int ExecuteStoredProcAsReader(string strName, IDorvolinParameterList oParameterList, bool bWantReturn, bool bExplicitLocking)
        {
            ThrowNotImplemented();
            return 0;
        }
        /// <summary>
        /// Accepts only SELECT. The rows handed to the reader belong to a separate copy, so reading
        /// them never touches the rows of the shared DataSet.
        /// </summary>
        public IDorvolinDataReader GetDataReader(string strSQL)
        {
            using (KdbLog kl = new KdbLog())
            {
                kl.Assert(null != strSQL, "GetDataReader method precondition\"strSQL != null\" not satisfied.");
                // for now just handle all code the same going into the interface.  We'll create
                // a new object once we translate the sql
                // create an instance of our parser, the sql statement translator
                SqlStmtTranslator oSqlStmtTranslator = new SqlStmtTranslator(strSQL, m_oDataSet);
                // The statement is parsed completely before its type is checked. A non-SELECT
                // statement with bad syntax reports the parser's error first.
                oSqlStmtTranslator.Parse();

                // Inside this branch, GetSelectedDataRows must run before SelectListColumns is
                // read. It builds the copy and prunes its columns, and the property stays null
                // until that has happened.
                if (oSqlStmtTranslator.Symbols.StatementType == SqlStmtTranslator.SymbolTable.StmtTypeEnum.StmtSelect)
                {
                    // get the selected DataRows
                    DataRow[] aDMDataRows = oSqlStmtTranslator.Exec.GetSelectedDataRows();
                    // get the columns collection of the selected columns
                    DataColumnCollection dataColumns = oSqlStmtTranslator.Exec.SelectListColumns;
                    return new DataReader(aDMDataRows, dataColumns);
                }
                else
                {
                    // just throw an exception, we don't support non-select statements here.
                    // should have used Execute()
                    Exception e = new Exception();
                    throw new ObroViaException(
                        ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                        "",
                        e.Source,
            e.StackTrace);
                }
            }
        }
        /// <summary>
        /// Stored procedures and functions do not exist for an XML file; both reader variants
        /// throw.
        /// </summary>
        public IDorvolinDataReader GetDataReaderFromStoredPro(string strName, IDorvolinParameterList oParameterList, bool bExplicitLocking)
        {
            ThrowNotImplemented();
            return null;
        }
        public IDorvolinDataReader GetDataReaderFromFunction(string strName, IDorvolinParameterList oParameterList)
        {
            ThrowNotImplemented();
            return null;
        }


        /// <summary>
        /// Even these capability queries throw rather than return false. Callers must not probe
        /// them on this connection.
        /// </summary>
        public bool SupportsBlobs()
        {
            ThrowNotImplemented();
            return false;
        }

        public bool SupportsExecuteImmediate()
        {
            ThrowNotImplemented();
            return false;
        }
        /// <summary>
        /// Blob reading and writing are not offered; both methods throw.
        /// </summary>
        public IDorvolinBlobReader GetBlobs(string strTable, string strParentIDField, int nParentID, string strIDField, int nID, string strMiscField, string strBlobField)
        {
            ThrowNotImplemented();
            return null;
        }
        public void PutBlob(string strFilename, string strTable, string strParentIDField, int nParentID, string strIDField, int nID, string strBlobField)
        {
            ThrowNotImplemented();
        }
        /// <summary>
        /// Check, Repair, Compact, GetSchema, ChangePassword and DeleteDatabase all throw the
        /// not-implemented error.
        /// </summary>
        public string[] Check()
        {
            ThrowNotImplemented();
            return null;
        }
        public void Repair()
        {
            ThrowNotImplemented();
        }
        public void Compact()
        {
            ThrowNotImplemented();
        }
        public string[] GetSchema()
        {
            ThrowNotImplemented();
            return null;
        }
        public void ChangePassword(string strUserID, string strOld, string strNew)
        {
            ThrowNotImplemented();
        }
        public void DeleteDatabase()
        {
            ThrowNotImplemented();
        }

        /// <summary>
        /// The DataSet loaded in the constructor is the only data source; replacing the connection
        /// object throws.
        /// </summary>
        public void SetConnection(Object oConnection)
        {
            ThrowNotImplemented();
        }
        /// <summary>
        /// Transaction-cache maintenance throws, matching FlushTransactionCache.
        /// </summary>
        public void ResubmitTransactionCache()
        {
            ThrowNotImplemented();
        }
        public void InitTransactionCache()
        {
            ThrowNotImplemented();
        }


        /// <summary>
        /// Throws the not-implemented error and saves nothing. Pending changes are written only by
        /// Close, and a using block around a Connection ends in this exception.
        /// </summary>
        public void Dispose()
        {
            ThrowNotImplemented();
        }
        #endregion
        /// <summary>
        /// Shared by every unsupported member. It always throws ObroViaException with
        /// OBROVIA_E_NOT_IMPLEMENTED and an empty message, so the return statements that follow its
        /// calls elsewhere are never reached.
        /// </summary>
        private void ThrowNotImplemented()
        {
            Exception e = new Exception();
            throw new ObroViaException(
                ObroViaErrorEnum.OBROVIA_E_NOT_IMPLEMENTED,
                "",
                e.Source,
    e.StackTrace);
        }

        /// <summary>
        /// Throws like the other maintenance members; there is no emptiness check for the loaded
        /// file.
        /// </summary>
        public void VerifyDatabaseIsEmpty()
        {
            ThrowNotImplemented();
        }

        public bool IsLastItemInCacheBeginTx()
        {
            ThrowNotImplemented();
            return false;
        }

        public string DumpTransCache()
        {
            ThrowNotImplemented();
            return null;
        }

        /// <summary>
        /// Reports true and ignores assignments. Without a transaction cache, the value has no
        /// effect on anything here.
        /// </summary>
        public bool CanHavePartialFlush
        {
            set
            {
                return; // ignore, we don't support transactions so it makes no difference
            }
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Command-text output is not offered. Reading OutputCommandTextFile or setting
        /// OutputCommandToText throws.
        /// </summary>
        public string OutputCommandTextFile { get { ThrowNotImplemented(); return null; } }
        public bool OutputCommandToText { set { ThrowNotImplemented(); } }

        #region private members
        /// <summary>
        /// The single in-memory copy of the loaded tables. Every translator created by Execute or
        /// GetDataReader reads or changes this same DataSet, and Close writes it out.
        /// </summary>
        private DataSet m_oDataSet;
        /// <summary>
        /// Path of the first XML file. It names the connection and is the only file Close writes
        /// to.
        /// </summary>
        private string m_strXmlFile;
        #endregion
        /// <summary>
        /// Holds the full pipeline for one SQL statement. A new instance is built for each Execute
        /// or GetDataReader call, so no parse state carries over from one statement to the next.
        /// </summary>
        internal class SqlStmtTranslator
        {
            #region constructors/destructors
            /// <summary>
            /// Wires the stages together. The Scanner reads from the Input, the Parser pulls tokens
            /// from the Scanner and fills the SymbolTable, and the Executor reads that same
            /// SymbolTable against the connection's DataSet. Because the Parser and Executor share
            /// the SymbolTable, Parse must be called before any Executor method.
            /// </summary>
            public SqlStmtTranslator(string strSqlStmt, DataSet oDataSet)
            {
                // construct our input device, a string.
                // post: m_oInput is a string to be tokenized
                m_oInput = new Input(strSqlStmt);
                m_oScanner = new Scanner(m_oInput);
                m_oSymbolTable = new SymbolTable();
                m_oParser = new Parser(m_oSymbolTable, m_oScanner);
                m_oExecutor = new Executor(m_oSymbolTable, oDataSet);
            }
            #endregion
            #region private members
            /// <summary>
            /// Each stage is created once in the constructor and lives as long as the translator.
            /// </summary>
            private Parser m_oParser = null;
            private Scanner m_oScanner = null;
            private Input m_oInput = null;
            private SymbolTable m_oSymbolTable = null;
            private Executor m_oExecutor = null;
            #endregion
            #region public properties
            /// <summary>
            /// Gets the symboltable object.
            /// This is used to browse the attributes of the instance.
            /// </summary>
            public SymbolTable Symbols
            {
                get
                {
                    return m_oSymbolTable;
                }
            }
            /// <summary>
            /// Gets the executor employed by the sql translator host 
            /// to execute its interpretation of the sql statement.
            /// </summary>
            public Executor Exec
            {
                get
                {
                    return m_oExecutor;
                }
            }
            #endregion
            /// <summary>
            /// Performs the parsing.  If the parse fails an exception is thrown.
            /// </summary>
            public void Parse()
            {
                // Fills the shared SymbolTable. Statement type, table name, column and value
                // lists, clause flags and the TOP count are all set as side effects of this call;
                // on a syntax error it throws partway through.
                m_oParser.ParseSqlStmt();
                return;
            }

            /// <summary>
            /// Pairs a token kind with the exact text scanned for it. String literals keep their
            /// outer and doubled quotes, and bracketed identifiers keep their brackets; the
            /// Executor strips them later.
            /// </summary>
            internal class Token
            {
                public Token()
                {
                    m_eTokenID = TokenEnum.TUnknown;
                    m_strLexeme = "";
                }
                /// <summary>
                /// The lexeme is stored as scanned. Keywords keep the letter case the user wrote,
                /// for example "select" with kind TSelect.
                /// </summary>
                public Token(TokenEnum eTokenID, string strLexeme)
                {
                    m_eTokenID = eTokenID;
                    m_strLexeme = strLexeme;
                }
                public TokenEnum TokenID
                {
                    get
                    {
                        return m_eTokenID;
                    }
                    set
                    {
                        m_eTokenID = value;
                    }
                }
                public string Lexeme
                {
                    get
                    {
                        return m_strLexeme;
                    }
                    set
                    {
                        m_strLexeme = value;
                    }
                }
                private TokenEnum m_eTokenID;
                private string m_strLexeme;
                /// <summary>
                /// Kinds are grouped by value range: literals and identifiers below 100,
                /// punctuation and comparison from 100, keywords from 200, and end of input at 900.
                /// TError is produced for a character that cannot start a token, an unclosed
                /// bracket or an unterminated string, and Match rejects it like any other mismatch.
                /// </summary>
                public enum TokenEnum
                {
                    /* Error condition */
                    TError = -1,
                    TUnknown = 0,
                    TIdentifier = 1,
                    /* '___'  or '''___'''  or '''___''' */
                    TStringLiteral = 2,
                    TNumericLiteral = 3,
                    /* operators */
                    TComma = 100,
                    TSemicolon = 101,
                    TPeriod = 102,
                    TAsterisk = 103,
                    TEqual = 104,
                    TNotEqual = 105,
                    TLeftParen = 106,
                    TRightParen = 107,
                    /* keywords */
                    TSelect = 200,
                    TFrom = 201,
                    TWhere = 202,
                    TOrder = 203,
                    TAsc = 204,
                    TDesc = 205,
                    TBy = 206,
                    TUpdate = 207,
                    TSet = 208,
                    TAnd = 209,
                    TOr = 210,
                    TInsert = 211,
                    TValues = 212,
                    TInto = 213,
                    TDelete = 214,
                    TTrue = 215,
                    TFalse = 216,
                    TTop = 217,
                    /* End of stream/string */
                    TEOS = 900
                };
            }
            /// <summary>
            /// Cursor over the SQL text. m_iLoc indexes the current, not yet consumed character,
            /// and any position at or past the end reads as the end-of-stream character.
            /// </summary>
            internal class Input
            {
                /// <summary>
                /// LookAheadOneToken and ParseFilterExpression save and overwrite this position
                /// through InputIndex to rewind or to jump over raw text.
                /// </summary>
                private int m_iLoc;
                private string m_strInputString;

                /// <summary>
                /// The cursor starts on the first character, so the first GetCurrentChar reads
                /// index 0 without any advance.
                /// </summary>
                public Input(string strInputString)
                {
                    m_iLoc = 0;
                    m_strInputString = strInputString;
                }
                /// <summary>
                /// The end marker is '\0'. An embedded '\0' in the SQL would therefore be read as
                /// the end of the statement.
                /// </summary>
                public const char c_chEOS = '\0';
                /// <summary>
                /// Gets or sets the string read by the input device.
                /// </summary>
                public string InputString
                {
                    get
                    {
                        return m_strInputString;
                    }
                    set
                    {
                        m_strInputString = value;
                    }
                }
                /// <summary>
                /// Gets or sets the current position of the input device.
                /// </summary>
                public int InputIndex
                {
                    get
                    {
                        return m_iLoc;
                    }
                    set
                    {
                        m_iLoc = value;
                    }
                }
                /// <summary>
                /// Method to obtain a new character from the input device.  
                /// </summary>
                /// <returns></returns>
                public char GetChar()
                {
                    // Advances the cursor, then returns the character it now points at, so the
                    // result is the next character rather than the current one. For "ab" with
                    // m_iLoc at 0, the first call moves to 1 and returns 'b', the second moves to
                    // 2 and returns '\0', and later calls return '\0' without moving. An empty
                    // string returns '\0' at once.
                    char chCurrent = c_chEOS;
                    int nLength = m_strInputString.Length;

                    /* if the local index m_iLoc equals the length -1 and not the length then we
               should return a '\0'.  This happens only in the case when we are already processing
               the end of the sql stament.  For example, 
               "select * from table_name_1" < - end of stmt
               "select * from table_name_1;" < - end of stmt
               "select * from table_name_1" | <- from if you think about the length and m_iLoc */
                    if (m_iLoc == nLength - 1)
                    {
                        m_iLoc += 1;
                        chCurrent = c_chEOS;
                        return chCurrent;
                    }
                    else if (m_iLoc < nLength)
                    {
                        // Reading after the increment keeps GetChar and GetCurrentChar in
                        // agreement. Both now report the same character until the next advance.
                        m_iLoc += 1;
                        chCurrent = m_strInputString[m_iLoc];
                        return chCurrent;
                    }
                    else
                    {
                        chCurrent = c_chEOS;
                        return chCurrent;
                    }
                }
                /// <summary>
                /// Method to obtain the last character from the input device.  
                /// </summary>
                /// <returns></returns>
                public char UngetChar()
                {
                    // Returns the character at the position held before stepping back one, and
                    // stays at 0 instead of going negative. The position must lie inside the
                    // string for that read to succeed.
                    int nTemp = m_iLoc;
                    if (m_iLoc > 0)
                    {
                        m_iLoc -= 1;
                    }
                    return m_strInputString[nTemp];
                }
                /// <summary>
                /// Method to obtain the character that we are currently at. 
                /// </summary>
                /// <returns></returns>
                public char GetCurrentChar()
                {
                    // Reads without moving. Any position at or past the end, including every
                    // position of an empty string, yields '\0', which the scanner turns into TEOS.
                    int nLength = m_strInputString.Length;
                    char chCurrent = c_chEOS;
                    if (m_iLoc < nLength)
                    {
                        chCurrent = m_strInputString[m_iLoc];
                    }
                    else
                    {
                        chCurrent = c_chEOS;
                    }
                    return chCurrent;
                }
            }
            /// <summary>
            /// Collects what the parser found in one statement: its kind, the single table named,
            /// the column names, the literal values, per-statement clause details and the TOP
            /// count. For UPDATE SET, ColumnNames and Values are parallel lists matched by index in
            /// the Executor. For SELECT, ColumnNames holds the select list and Values stays empty.
            /// </summary>
            public class SymbolTable
            {
                public SymbolTable()
                {
                    // Every statement starts as unknown; ParseSqlStmt replaces this before parsing
                    // the body, and the Executor checks it before acting.
                    m_eStmtType = StmtTypeEnum.StmtUnknown;
                    m_strTableName = "";
                    m_strColumnNameArray = new ArrayList();
                    m_strTableNameArray = new ArrayList();
                    m_oValueArray = new ArrayList();
                    m_oAttrSelectStmt = new AttrSelectStmt(this);
                    m_oAttrUpdateStmt = new AttrUpdateStmt(this);
                    m_oAttrDeleteStmt = new AttrDeleteStmt(this);
                    // A parameterless TopRowCount is the struct default, with HasTopRowCount false
                    // and RowCount 0. No row limit applies unless the parser stores a TOP value.
                    m_oTopRowCount = new TopRowCount();
                }
                public StmtTypeEnum StatementType
                {
                    get
                    {
                        return m_eStmtType;
                    }
                    set
                    {
                        m_eStmtType = value;
                    }
                }
                /// <summary>
                /// Set exactly once per statement by the parser, brackets included if the user
                /// wrote them. The Executor uses it directly as the DataSet table key.
                /// </summary>
                public string TableName
                {
                    get
                    {
                        return m_strTableName;
                    }
                    set
                    {
                        m_strTableName = value;
                    }
                }
                /// <summary>
                /// Names are stored as scanned. A bracketed name keeps its brackets, and a
                /// qualified name keeps only the part after the period.
                /// </summary>
                public ArrayList ColumnNames
                {
                    get
                    {
                        return m_strColumnNameArray;
                    }
                }
                public ArrayList TableNames
                {
                    get
                    {
                        return m_strTableNameArray;
                    }
                }
                /// <summary>
                /// Holds raw lexemes: string literals with their quotes, digit strings, or the
                /// words TRUE and FALSE as written. FormatValue later turns each into a column
                /// value.
                /// </summary>
                public ArrayList Values
                {
                    get
                    {
                        return m_oValueArray;
                    }
                }
                /// <summary>
                /// The three attribute objects are created up front for every statement. Only the
                /// one matching StatementType is filled by the parser.
                /// </summary>
                public AttrSelectStmt SelectStmtAttributes
                {
                    get
                    {
                        return m_oAttrSelectStmt;
                    }
                }
                public AttrUpdateStmt UpdateStmtAttributes
                {
                    get
                    {
                        return m_oAttrUpdateStmt;
                    }
                }
                public AttrDeleteStmt DeleteStmtAttributes
                {
                    get
                    {
                        return m_oAttrDeleteStmt;
                    }
                }
                /// <summary>
                /// TopRowCount is a struct with read-only fields, so the parser replaces the whole
                /// value through this setter when it reads TOP.
                /// </summary>
                public TopRowCount TopRowCount
                {
                    get
                    {
                        return m_oTopRowCount;
                    }
                    set
                    {
                        m_oTopRowCount = value;
                    }
                }
                /// <summary>
                /// A utility method that searches a column name and determines
                /// if it is in the containing SymbolTable's table column names.
                /// This method also allows square brackets on the Columns.  If square
                /// brackets are included they must be embedded in the name itself.
                /// This method is a utility to between supporting the "*" token being 
                /// returned by the parser versus a match for row names.
                /// A true return value indicates success a false return value
                /// indicates failure.
                /// </summary>
                /// <param name="strColumnName">a string column name</param>
                /// <returns>the result of the search</returns>
                public bool IsColumnInColumns(string strColumnName)
                {
                    // Both sides are lowercased, so the match ignores case. Brackets are removed
                    // from the searched name here and from each stored name in the loop, so
                    // "Name", "[name]" and "[NAME]" all match one another.
                    bool bIsColumnInColumns = false;
                    char[] bracesToTrim = { '[', ']' };
                    string strColumnNameTrim = null;
                    string strColumnNameBase = strColumnName.ToLowerInvariant();
                    // Only names of two or more characters that start with '[' and end with ']'
                    // are unbracketed. A lone "[" or a name like "[a" is compared as it stands.
                    if (strColumnNameBase.Length > 1)
                    {
                        if ('[' == strColumnNameBase[0] && ']' == strColumnNameBase[strColumnNameBase.Length - 1])
                        {
                            // Trim removes every leading and trailing bracket, not just one pair,
                            // so "[[a]]" becomes "a".
                            strColumnNameTrim = strColumnNameBase.Trim(bracesToTrim);
                        }
                        else
                        {
                            strColumnNameTrim = strColumnNameBase;
                        }
                    }
                    else
                    {
                        strColumnNameTrim = strColumnNameBase;
                    }

                    // "[]" trims to an empty string, and an empty input stays empty; neither can
                    // match a column.
                    if (strColumnNameTrim.Length < 1)
                    {
                        bIsColumnInColumns = false;
                        return bIsColumnInColumns;
                    }

                    // With an empty select list, as for "SELECT *", the loop does not run and the
                    // result is false. The caller only consults this method when '*' was not used.
                    int nTotalColumnCount = m_strColumnNameArray.Count;
                    for (int i = 0; i < nTotalColumnCount; i++)
                    {
                        // Each selected name is compared first as written, lowercased, and then
                        // without brackets. The loop stops at the first hit.
                        string strCurColumnBase = ((string)m_strColumnNameArray[i]).ToLowerInvariant();
                        if (strCurColumnBase == strColumnNameTrim)
                        {
                            bIsColumnInColumns = true;
                            break;
                        }
                        int nCurBaseLength = strCurColumnBase.Length;
                        if (nCurBaseLength > 1 && '[' == strCurColumnBase[0] && ']' == strCurColumnBase[nCurBaseLength - 1])
                        {
                            string strCurColumnTrim = strCurColumnBase.Trim(bracesToTrim);
                            if (strCurColumnTrim == strColumnNameTrim)
                            {
                                bIsColumnInColumns = true;
                                break;
                            }
                        }
                    }
                    return bIsColumnInColumns;

                }
                /// <summary>
                /// Records the WHERE text and ORDER BY details of a SELECT. The Executor passes
                /// FilterExpression and SortExpression straight to DataTable.Select.
                /// </summary>
                public class AttrSelectStmt
                {
                    public AttrSelectStmt(SymbolTable oSymbolTable)
                    {
                        m_oSymbolTable = oSymbolTable;
                        // FilterExpression stays null when there is no WHERE, and DataTable.Select
                        // treats a null filter as selecting every current row.
                        m_strFilterExpr = null;
                        m_strOrderByColumnName = null;
                        m_bSelectAllColumns = false;
                        m_bAscEncountered = false;
                        m_bDescEncountered = false;
                        m_bFilterExprEncountered = false;
                        m_bOrderByEncountered = false;
                    }
                    public string FilterExpression
                    {
                        get
                        {
                            return m_strFilterExpr;
                        }
                        set
                        {
                            m_strFilterExpr = value;
                        }
                    }
                    public string OrderByColumnName
                    {
                        get
                        {
                            return m_strOrderByColumnName;
                        }
                        set
                        {
                            m_strOrderByColumnName = value;
                        }
                    }
                    public bool SelectAllColumns
                    {
                        get
                        {
                            return m_bSelectAllColumns;
                        }
                        set
                        {
                            m_bSelectAllColumns = value;
                        }
                    }
                    public bool AscEncountered
                    {
                        get
                        {
                            return m_bAscEncountered;
                        }
                        set
                        {
                            m_bAscEncountered = value;
                        }
                    }
                    public bool DescEncountered
                    {
                        get
                        {
                            return m_bDescEncountered;
                        }
                        set
                        {
                            m_bDescEncountered = value;
                        }
                    }
                    public bool FilterExprEncountered
                    {
                        get
                        {
                            return m_bFilterExprEncountered;
                        }
                        set
                        {
                            m_bFilterExprEncountered = value;
                        }
                    }
                    public bool OrderByEncountered
                    {
                        get
                        {
                            return m_bOrderByEncountered;
                        }
                        set
                        {
                            m_bOrderByEncountered = value;
                        }
                    }
                    /// <summary>
                    /// Builds the sort argument for DataTable.Select, checking ASC before DESC.
                    /// OrderIndex with DESC gives "OrderIndex DESC". A column with no direction
                    /// gives the bare name, which DataTable.Select sorts ascending. Without ORDER
                    /// BY the result is an empty string, which requests no sort.
                    /// </summary>
                    public string SortExpression
                    {
                        get
                        {
                            string strSortExpression;
                            // Both the stored name and the encountered flag are required. The
                            // parser always sets them together, so a half-set state yields no
                            // sort.
                            if (null != m_strOrderByColumnName && m_bOrderByEncountered)
                            {
                                if (m_bAscEncountered)
                                {
                                    strSortExpression = m_strOrderByColumnName + " ASC";
                                }
                                else if (m_bDescEncountered)
                                {
                                    strSortExpression = m_strOrderByColumnName + " DESC";
                                }
                                else
                                {
                                    strSortExpression = m_strOrderByColumnName;
                                }
                            }
                            else
                            {
                                strSortExpression = "";
                            }
                            return strSortExpression;
                        }
                    }
                    private SymbolTable m_oSymbolTable;
                    private string m_strFilterExpr;
                    private string m_strOrderByColumnName;
                    private bool m_bSelectAllColumns;
                    private bool m_bAscEncountered;
                    private bool m_bDescEncountered;
                    private bool m_bFilterExprEncountered;
                    private bool m_bOrderByEncountered;
                }
                /// <summary>
                /// Keeps the WHERE column names of an UPDATE and their literal values as parallel
                /// lists. The Executor reads entry i of each as one key column and its value, in
                /// the order written.
                /// </summary>
                public class AttrUpdateStmt
                {
                    public AttrUpdateStmt(SymbolTable oSymbolTable)
                    {
                        m_oSymbolTable = oSymbolTable;
                        m_strPriKeyColumnNameArray = new ArrayList();
                        m_oPriKeyValueArray = new ArrayList();
                        m_bWhereEncountered = false;
                    }
                    public ArrayList PrimaryKeyColumnNames
                    {
                        get
                        {
                            return m_strPriKeyColumnNameArray;
                        }
                    }
                    public ArrayList PrimaryKeyColumnValues
                    {
                        get
                        {
                            return m_oPriKeyValueArray;
                        }
                    }
                    public bool WhereEncountered
                    {
                        get
                        {
                            return m_bWhereEncountered;
                        }
                        set
                        {
                            m_bWhereEncountered = value;
                        }
                    }
                    private SymbolTable m_oSymbolTable;
                    private ArrayList m_strPriKeyColumnNameArray;
                    private ArrayList m_oPriKeyValueArray;
                    private bool m_bWhereEncountered;
                }
                /// <summary>
                /// Same parallel name and value lists as for UPDATE, filled by the same parser
                /// methods and consumed the same way by DeleteFromDataSet.
                /// </summary>
                public class AttrDeleteStmt
                {
                    public AttrDeleteStmt(SymbolTable oSymbolTable)
                    {
                        m_oSymbolTable = oSymbolTable;
                        m_strPriKeyColumnNameArray = new ArrayList();
                        m_oPriKeyValueArray = new ArrayList();
                        m_bWhereEncountered = false;
                    }
                    public ArrayList PrimaryKeyColumnNames
                    {
                        get
                        {
                            return m_strPriKeyColumnNameArray;
                        }
                    }
                    public ArrayList PrimaryKeyColumnValues
                    {
                        get
                        {
                            return m_oPriKeyValueArray;
                        }
                    }
                    public bool WhereEncountered
                    {
                        get
                        {
                            return m_bWhereEncountered;
                        }
                        set
                        {
                            m_bWhereEncountered = value;
                        }
                    }
                    private SymbolTable m_oSymbolTable;
                    private ArrayList m_strPriKeyColumnNameArray;
                    private ArrayList m_oPriKeyValueArray;
                    private bool m_bWhereEncountered;
                }
                /// <summary>
                /// ParseSqlStmt sets the type before parsing the body, because several parser
                /// methods branch on it while the body is read.
                /// </summary>
                public enum StmtTypeEnum
                {
                    StmtError = -1,
                    StmtUnknown = 0,
                    StmtSelect = 1,
                    StmtUpdate = 2,
                    StmtInsert = 3,
                    StmtDelete = 4
                };
                private StmtTypeEnum m_eStmtType;
                private string m_strTableName;
                private ArrayList m_strColumnNameArray;
                private ArrayList m_strTableNameArray;
                private ArrayList m_oValueArray;
                private AttrSelectStmt m_oAttrSelectStmt;
                private AttrUpdateStmt m_oAttrUpdateStmt;
                private AttrDeleteStmt m_oAttrDeleteStmt;
                private TopRowCount m_oTopRowCount;
            }
            /// <summary>
            /// Only the one-argument constructor sets HasTopRowCount to true. The struct's default
            /// value reports false, which is how the absence of TOP is represented.
            /// </summary>
            internal struct TopRowCount
            {
                /// <summary>
                /// Any non-negative count is stored as given, including 0, which later produces an
                /// empty result.
                /// </summary>
                public TopRowCount(int nTopRowCount)
                {
                    m_nTopRowCount = nTopRowCount;
                    m_bHasTopTowCount = true;
                }

                public bool HasTopRowCount
                {
                    get
                    {
                        return m_bHasTopTowCount;
                    }
                }

                public int RowCount
                {
                    get
                    {
                        return m_nTopRowCount;
                    }
                }

                private readonly bool m_bHasTopTowCount;
                private readonly int m_nTopRowCount;
            }
            /// <summary>
            /// Turns the Input into tokens on demand. After each token, the input position rests on
            /// the first character not yet consumed, and LookAheadOneToken relies on that when it
            /// rewinds.
            /// </summary>
            internal class Scanner
            {
                #region constructors/destructors
                public Scanner(Input input)
                {
                    m_oInput = input;
                }
                #endregion
                #region public members
                /// <summary>
                /// Public because ParseFilterExpression reads the raw text and moves the position
                /// directly, bypassing tokenization.
                /// </summary>
                public Input m_oInput;
                #endregion
                #region private members
                /// <summary>
                /// Utility to determine if a string matches a keyword. also returns the token ID since 
                /// if IsKeyword(x,y) is true then y is the token ID of the keyword.
                /// </summary>
                /// <param name="strLexeme"></param>
                /// <param name="tokenID"></param>
                /// <returns></returns>
                private bool IsKeyword(string strLexeme, out Token.TokenEnum tokenID)
                {
                    bool bIsKeyword = false;
                    // Invariant uppercasing makes keywords case-insensitive and independent of the
                    // current culture, so "select", "Select" and "SELECT" all yield TSelect. Only
                    // whole lexemes are compared, so "Orders" stays an identifier. A keyword can
                    // still serve as a name when written in brackets, since bracketed text never
                    // reaches this check.
                    string strLexemeSearch = strLexeme.ToUpperInvariant();
                    if ("SELECT" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TSelect;
                    }
                    else if ("FROM" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TFrom;
                    }
                    else if ("WHERE" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TWhere;
                    }
                    else if ("ORDER" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TOrder;
                    }
                    else if ("BY" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TBy;
                    }
                    else if ("ASC" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TAsc;
                    }
                    else if ("DESC" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TDesc;
                    }
                    else if ("UPDATE" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TUpdate;
                    }
                    else if ("SET" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TSet;
                    }
                    else if ("AND" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TAnd;
                    }
                    else if ("OR" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TOr;
                    }
                    else if ("INSERT" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TInsert;
                    }
                    else if ("VALUES" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TValues;
                    }
                    else if ("INTO" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TInto;
                    }
                    else if ("DELETE" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TDelete;
                    }
                    else if ("TRUE" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TTrue;
                    }
                    else if ("FALSE" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TFalse;
                    }
                    else if ("TOP" == strLexemeSearch)
                    {
                        bIsKeyword = true;
                        tokenID = Token.TokenEnum.TTop;
                    }
                    else
                    {
                        // When the result is false, the out value is just a placeholder; the
                        // caller assigns TIdentifier instead.
                        bIsKeyword = false;
                        tokenID = Token.TokenEnum.TUnknown;
                    }
                    return bIsKeyword;
                }
                /// <summary>
                /// Consumes white space and gets back to the first
                /// character of interest.
                /// </summary>
                private void SkipWhiteSpace()
                {
                    // Starts from the current character without advancing, so a position already
                    // on a non-space character is left unchanged. The loop ends at '\0' because
                    // that is not white space.
                    char chChar = m_oInput.GetCurrentChar();
                    while (Char.IsWhiteSpace(chChar))
                    {
                        chChar = m_oInput.GetChar();
                    }
                }
                #endregion
                /// <summary>
                /// GetNextToken is the primary driver of the scanning.
                /// it is from this method that the token is created and returned
                /// to the consuming host.
                /// </summary>
                /// <returns></returns>
                public Token GetNextToken()
                {
                    try
                    {
                        // Chooses the token kind from the first non-space character: a letter or
                        // underscore starts a word, '[' a bracketed identifier, a digit a number,
                        // a quote a string literal, and ; , . * = a single-character token. Every
                        // branch sets bExitLoop or returns, so the outer loop body runs once per
                        // call.
                        bool bExitLoop = false;
                        Token tokenCurrent = new Token(Token.TokenEnum.TUnknown, "");
                        Token.TokenEnum tokenIDKeyword = Token.TokenEnum.TUnknown;
                        System.Text.StringBuilder sbLexeme = new System.Text.StringBuilder();

                        // get a character, if it is a new line, tab, or space just 
                        // loop and get the next character.
                        SkipWhiteSpace();
                        char chCurrent = m_oInput.GetCurrentChar();

                        // handle a letter for the start
                        while (!bExitLoop)
                        {
                            // Consumes letters, digits and underscores, then classifies the word.
                            // For "Storage.Name" this branch stops at the period and returns
                            // "Storage", leaving the period for the next call.
                            if (Char.IsLetter(chCurrent) ||
                            '_' == chCurrent)
                            {
                                while (Char.IsLetter(chCurrent) ||
                              Char.IsNumber(chCurrent) ||
                            '_' == chCurrent)
                                {
                                    // The loop ends on the first character that cannot continue a
                                    // word, and that character stays current for the next token.
                                    sbLexeme.Append(chCurrent);
                                    chCurrent = m_oInput.GetChar();
                                }
                                tokenCurrent.Lexeme = sbLexeme.ToString();
                                if (IsKeyword(tokenCurrent.Lexeme, out tokenIDKeyword))
                                {
                                    tokenCurrent.TokenID = tokenIDKeyword;
                                }
                                else
                                {
                                    tokenCurrent.TokenID = Token.TokenEnum.TIdentifier;
                                }
                                bExitLoop = true;
                            }
                            else if ('[' == chCurrent)
                            {
                                // A bracketed name may also contain '#', but not spaces or other
                                // punctuation. The brackets stay in the lexeme, which is why later
                                // code trims them before column lookups.
                                sbLexeme.Append(chCurrent);
                                chCurrent = m_oInput.GetChar();
                                while (Char.IsLetter(chCurrent) ||
                              Char.IsNumber(chCurrent) ||
                            '_' == chCurrent ||
                            '#' == chCurrent)
                                {
                                    sbLexeme.Append(chCurrent);
                                    chCurrent = m_oInput.GetChar();
                                }
                                if (']' == chCurrent)
                                {
                                    sbLexeme.Append(chCurrent);
                                    chCurrent = m_oInput.GetChar();
                                    tokenCurrent.Lexeme = sbLexeme.ToString();
                                    tokenCurrent.TokenID = Token.TokenEnum.TIdentifier;
                                }
                                else
                                {
                                    tokenCurrent.Lexeme = sbLexeme.ToString();
                                    // A missing ']' yields TError with the partial text. For
                                    // example, "[My Col]" stops at the space and fails the next
                                    // Match.
                                    tokenCurrent.TokenID = Token.TokenEnum.TError;
                                }
                                bExitLoop = true;
                            }
                            else if (Char.IsDigit(chCurrent))
                            {
                                // Only runs of unsigned digits form numbers. "3.5" scans as 3, a
                                // period and 5, and a minus sign cannot start any token.
                                while (Char.IsDigit(chCurrent))
                                {
                                    sbLexeme.Append(chCurrent);
                                    chCurrent = m_oInput.GetChar();
                                }
                                tokenCurrent.Lexeme = sbLexeme.ToString().Trim();
                                tokenCurrent.TokenID = Token.TokenEnum.TNumericLiteral;
                                bExitLoop = true;
                            }
                            else if ('\'' == chCurrent) /* String literals */
                            {
                                // Counts quotes so that a doubled quote stays inside the literal.
                                // After each closing quote the next character is checked, and a
                                // second quote there makes the count odd again, so scanning
                                // continues. For 'it''s' the count reaches 2 and 3 at the inner
                                // pair and 4 at the final quote, so the lexeme is 'it''s' with all
                                // quotes kept.
                                int nQuotesEncountered = 1; // have seen one quote going in.
                                do
                                {
                                    sbLexeme.Append(chCurrent);
                                    chCurrent = m_oInput.GetChar();
                                    // Reaching the end before the count is even returns TError
                                    // with the text read so far, so an unclosed literal cannot run
                                    // past the statement.
                                    if (chCurrent == '\0') /* we have processed the last character */
                                    {
                                        tokenCurrent.Lexeme = sbLexeme.ToString();
                                        tokenCurrent.TokenID = Token.TokenEnum.TError;
                                        bExitLoop = true;
                                        return tokenCurrent;
                                    }
                                    else if ('\'' == chCurrent)
                                    {
                                        sbLexeme.Append(chCurrent);
                                        nQuotesEncountered++;
                                        chCurrent = m_oInput.GetChar();
                                        if ('\'' == chCurrent)
                                        {
                                            nQuotesEncountered++;
                                        }
                                    }
                                }
                                while (nQuotesEncountered % 2 != 0);
                                // The exit condition is checked after the character following the
                                // closing quote has already been read, so that character is
                                // current for the next token.
                                tokenCurrent.Lexeme = sbLexeme.ToString().Trim();
                                tokenCurrent.TokenID = Token.TokenEnum.TStringLiteral;
                                bExitLoop = true;
                            }

                            else if (';' == chCurrent) /* operators */
                            {
                                tokenCurrent.Lexeme = Char.ToString(chCurrent);
                                tokenCurrent.TokenID = Token.TokenEnum.TSemicolon;
                                // Single-character tokens call GetChar only to move past
                                // themselves. The next call starts with GetCurrentChar on the
                                // following character.
                                m_oInput.GetChar();
                                bExitLoop = true;
                            }
                            else if (',' == chCurrent)
                            {
                                tokenCurrent.Lexeme = Char.ToString(chCurrent);
                                tokenCurrent.TokenID = Token.TokenEnum.TComma;
                                m_oInput.GetChar();
                                bExitLoop = true;
                            }
                            else if ('.' == chCurrent)
                            {
                                tokenCurrent.Lexeme = Char.ToString(chCurrent);
                                tokenCurrent.TokenID = Token.TokenEnum.TPeriod;
                                m_oInput.GetChar();
                                bExitLoop = true;
                            }
                            else if ('*' == chCurrent)
                            {
                                tokenCurrent.Lexeme = Char.ToString(chCurrent);
                                tokenCurrent.TokenID = Token.TokenEnum.TAsterisk;
                                m_oInput.GetChar();
                                bExitLoop = true;
                            }
                            else if ('=' == chCurrent) /* relational operators */
                            {
                                tokenCurrent.Lexeme = Char.ToString(chCurrent);
                                tokenCurrent.TokenID = Token.TokenEnum.TEqual;
                                m_oInput.GetChar();
                                bExitLoop = true;
                            }
                            else if ((Input.c_chEOS == chCurrent))
                            {
                                // End of input produces TEOS without advancing, so repeated calls
                                // keep returning TEOS. ParseSqlStmt requires exactly this token
                                // after each statement.
                                tokenCurrent.Lexeme = "";
                                tokenCurrent.TokenID = Token.TokenEnum.TEOS;
                                bExitLoop = true;
                            }
                            else
                            {
                                // Any other character, for example '<', '>', '(' or '!', yields
                                // TError with an empty lexeme. This is why SELECT filters are
                                // copied as raw text instead of being tokenized.
                                tokenCurrent.Lexeme = "";
                                tokenCurrent.TokenID = Token.TokenEnum.TError;
                                bExitLoop = true;
                            }
                        }
                        return tokenCurrent;
                    }
                    catch
                    {
                        throw;
                    }
                }
                /// <summary>
                /// Provides useful parsing behavior for a single token look ahead.
                /// </summary>
                /// <returns></returns>
                public Token LookAheadOneToken()
                {
                    // Saves the position, scans one token and restores the position, so the token
                    // is seen but not consumed. Skipped white space is restored too, and the
                    // following GetNextToken skips it again.
                    int nInputIndex = m_oInput.InputIndex;
                    Token tokCur = this.GetNextToken();
                    m_oInput.InputIndex = nInputIndex;
                    return tokCur;
                }
            }
            /// <summary>
            /// Recursive-descent parser over the token stream. Each Parse method consumes its part
            /// of the statement with Match, uses one-token lookahead to choose between
            /// alternatives, and records results in the SymbolTable as it goes.
            /// </summary>
            internal class Parser
            {
                #region constructors/destructors
                public Parser(SymbolTable oSymbolTable, Scanner oScanner)
                {
                    m_oScanner = oScanner;
                    m_oSymbolTable = oSymbolTable;
                }
                #endregion
                #region public members
                /// <summary>
                /// ParseFilterExpression reaches through the scanner to the Input it shares, so the
                /// parser and scanner always see the same position.
                /// </summary>
                public Scanner m_oScanner;
                public SymbolTable m_oSymbolTable;
                #endregion
                #region private members
                /// <summary>
                /// Matches the current token ID with the provided token ID/ used by the parser when we
                /// know the type of token that we require in the stream.
                /// </summary>
                /// <param name="eTokenID"></param>
                /// <returns></returns>
                private Token Match(Token.TokenEnum eTokenID)
                {
                    // Consumes the next token whatever its kind, and throws
                    // OBROVIA_E_INVALID_SQL_FROM_XML_CONN with resource text 101 if the kind
                    // differs from eTokenID. On success the matched token is returned, so callers
                    // can keep its lexeme as a table or column name.
                    Token tokCur = m_oScanner.GetNextToken();
                    if (tokCur.TokenID != eTokenID)
                    {
                        int nResID = 101;
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_INVALID_SQL_FROM_XML_CONN,
                            new ObroViaRes().GetString(nResID),
                            e.Source,
            e.StackTrace);
                    }
                    return tokCur;
                }

                private void ParseColumnRef()
                {
                    // A '*' is accepted only while the statement type is SELECT and sets
                    // SelectAllColumns. An identifier becomes a column name. TOP is left
                    // unconsumed so ParseSelectList can read its count, and anything else throws.
                    Token tokLookAhead = m_oScanner.LookAheadOneToken();
                    switch (tokLookAhead.TokenID)
                    {
                        /* handle the * case */
                        case Token.TokenEnum.TAsterisk:
                            if (SymbolTable.StmtTypeEnum.StmtSelect ==
                                m_oSymbolTable.StatementType)
                            {
                                Match(Token.TokenEnum.TAsterisk);
                                m_oSymbolTable.SelectStmtAttributes.SelectAllColumns = true;
                            }
                            else  /* illegal use of * */
                            {
                                int nResID = 101;
                                Exception e = new Exception();
                                throw new ObroViaException(
                                    ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                                    new ObroViaRes().GetString(nResID),
                                    e.Source,
                    e.StackTrace);
                            }
                            break;
                        /* we have a column name either fully qualified or
                         * not. */
                        case Token.TokenEnum.TIdentifier:
                            Match(Token.TokenEnum.TIdentifier);
                            Token tokNext = m_oScanner.LookAheadOneToken();
                            // For a qualified name such as Storage.Name, the second Match result
                            // replaces the first token, so only "Name" is stored and the qualifier
                            // is dropped.
                            if (tokNext.TokenID == Token.TokenEnum.TPeriod) /* fully qualified */
                            {
                                Match(Token.TokenEnum.TPeriod);
                                tokLookAhead = Match(Token.TokenEnum.TIdentifier);
                            }
                            m_oSymbolTable.ColumnNames.Add(tokLookAhead.Lexeme);
                            break;
                        /* just return since this is the last of the select list */
                        case Token.TokenEnum.TTop:
                            break;
                        default:
                            int nResIDDefault = 101;
                            Exception eDefault = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                                new ObroViaRes().GetString(nResIDDefault),
                                eDefault.Source,
                eDefault.StackTrace);
                    }
                }

                /* performs the select list aspects of a select statement */
                private void ParseSelectList()
                {
                    // Parses one column reference, then recurses after each comma until FROM
                    // follows. TOP must come first: in "SELECT TOP 5 Name FROM T", ParseColumnRef
                    // leaves TOP alone, this switch reads TOP and 5, then recurses to parse Name.
                    // A TOP placed after a column instead makes the recursive ParseColumnRef meet
                    // FROM and throw.
                    ParseColumnRef();
                    Token curToken = m_oScanner.LookAheadOneToken();
                    switch (curToken.TokenID)
                    {
                        case Token.TokenEnum.TComma:
                            Match(Token.TokenEnum.TComma);
                            ParseSelectList();
                            break;
                        case Token.TokenEnum.TTop:
                            Match(Token.TokenEnum.TTop);
                            Token topToken = Match(Token.TokenEnum.TNumericLiteral);
                            // The scanner produced only digits, so the count is never negative. A
                            // digit run too long for an int makes int.Parse throw
                            // OverflowException, and TOP 0 keeps a limit of zero rows.
                            int topRowCount = int.Parse(topToken.Lexeme);
                            TopRowCount t = new TopRowCount(topRowCount);
                            m_oSymbolTable.TopRowCount = t;
                            ParseSelectList();
                            break;
                        case Token.TokenEnum.TFrom:
                            // FROM is only looked at here; ParseSelectStmt matches it.
                            break;
                        default:
                            int nResID = 101;
                            Exception e = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                                new ObroViaRes().GetString(nResID),
                                e.Source,
                e.StackTrace);
                    }
                }
                /* performs the order by clause aspects of a select statement */
                private void ParseOrderByClause()
                {
                    Token tokFirstIdent = null;
                    Token tokCurrent = null;
                    // Accepts exactly one ORDER BY column with an optional ASC or DESC. A second
                    // column after a comma is left unconsumed, which makes the final
                    // end-of-statement match throw.
                    Match(Token.TokenEnum.TOrder);
                    Match(Token.TokenEnum.TBy);
                    /* The next term is either an asc|desc or an identifier optionally identifier'd qualified
                     * identifier.  This means we can have Storage.OrderIndex.
                     * We don't care if they are qualified though because we are not going to qualify this back
                     * to the sql stmt. this is based on the fact that an order by clause is going to come after
                     * the filter expression and can only have 1 column reference.  The upshot is that 
                     * filter expressions of the form below are supported:
                     * WHERE (Storage.MaxClusters >0) ORDER BY OrderIndex ASC|DESC;"
                     * WHERE (Storage.MaxClusters >0) ORDER BY Storage.OrderIndex DESC;"
                     */
                    tokCurrent = Match(Token.TokenEnum.TIdentifier);
                    Token tokLookAhead = m_oScanner.LookAheadOneToken();
                    if (tokLookAhead.TokenID == Token.TokenEnum.TPeriod)
                    {
                        Match(Token.TokenEnum.TPeriod);
                        tokCurrent = Match(Token.TokenEnum.TIdentifier);
                    }
                    // Both fields are set together; SortExpression needs the name and the flag
                    // before it produces a sort string.
                    m_oSymbolTable.SelectStmtAttributes.OrderByColumnName = tokCurrent.Lexeme;
                    m_oSymbolTable.SelectStmtAttributes.OrderByEncountered = true;
                    // With neither keyword present, nothing more is consumed and both direction
                    // flags stay false.
                    tokCurrent = m_oScanner.LookAheadOneToken();
                    if (Token.TokenEnum.TAsc == tokCurrent.TokenID)
                    {
                        Match(Token.TokenEnum.TAsc);
                        m_oSymbolTable.SelectStmtAttributes.AscEncountered = true;
                    }
                    else if (Token.TokenEnum.TDesc == tokCurrent.TokenID)
                    {
                        Match(Token.TokenEnum.TDesc);
                        m_oSymbolTable.SelectStmtAttributes.DescEncountered = true;
                    }
                }
                /* performs the filter expression aspects of the select statement,  This is 
                 * based on a simple gathering technique because we can parse the expression
                 * in the context of a DataTable.Select().  Just obtain the string literal
                 * from the original source following 'Where' keyword and place it in our
                 * filter expression. */
                private void ParseFilterExpression()
                {
                    // On entry the position is just past the WHERE keyword, because Match has
                    // consumed it. The filter is the raw text from there to the first " order " in
                    // the statement, or else to the last "; ", or else to the end.
                    int nWhereIndex = -1;
                    int nOrderIndex = -1;
                    int nEOS = -1;
                    string oStr2Parse = m_oScanner.m_oInput.InputString;
                    // Lowercasing makes the searches case-insensitive and leaves the length
                    // unchanged, so indexes found here are valid in the original string. The
                    // appended space lets a final ';' match "; ".
                    string oStrLwrIn = oStr2Parse.ToLowerInvariant() + " ";
                    int nOldStmtIndex = m_oScanner.m_oInput.InputIndex;
                    /* find ';' indicating end of stmt. */
                    nEOS = oStrLwrIn.LastIndexOf("; ");
                    /* find ' where ' signifying the beginning of the filter expr */
                    nWhereIndex = oStrLwrIn.IndexOf(" where ");
                    /* find '; or order' signifying the end of the filter expr and the
                     * beginning of the order by expression */
                    nOrderIndex = oStrLwrIn.IndexOf(" order ");
                    int nEndOfFilterExprIndex = -1;
                    // The markers are matched with a space on each side, so ORDER ends the filter
                    // only when a space character precedes and follows it.
                    if (-1 != nOrderIndex)
                    {
                        nEndOfFilterExprIndex = nOrderIndex;
                    }
                    else if (-1 != nEOS)
                    {
                        nEndOfFilterExprIndex = nEOS;
                    }
                    else
                    {
                        nEndOfFilterExprIndex = oStr2Parse.Length;
                    }
                    // For "SELECT * FROM Storage WHERE Storage.MaxClusters > 0 ORDER BY
                    // OrderIndex", the start is the space after WHERE and the end is the space
                    // before ORDER, so trimming leaves "Storage.MaxClusters > 0".
                    int nFilterExprLength = nEndOfFilterExprIndex - nOldStmtIndex;
                    string strFilterExpr = oStr2Parse.Substring(nOldStmtIndex, nFilterExprLength).Trim();
                    string tableName = m_oSymbolTable.TableName;
                    // Removing the table prefix case-insensitively turns that example into
                    // "MaxClusters > 0", the unqualified form DataTable.Select evaluates against
                    // the table it runs on. Prefixes naming other tables are left untouched.
                    if (tableName != null && tableName.Length > 0)
                    {
                        strFilterExpr = ReplaceNoCase(strFilterExpr, tableName + ".", "");
                    }
                    m_oSymbolTable.SelectStmtAttributes.FilterExpression = strFilterExpr;
                    m_oSymbolTable.SelectStmtAttributes.FilterExprEncountered = true;
                    /* this updates the index to reflect where we are in the processing. */
                    m_oScanner.m_oInput.InputIndex = nOldStmtIndex + nFilterExprLength;
                }
                /// <summary>
                /// Parses for a select SQL stmt.
                /// </summary>
                private void ParseSelectStmt()
                {
                    // Expects the select list, FROM and one table name, then optional WHERE, ORDER
                    // BY and ';', in that order. The lookahead is refreshed after each optional
                    // part, so ORDER BY written before WHERE leaves WHERE unparsed and fails at
                    // the end-of-statement match.
                    Token tokLookAhead = null;
                    Token tokCurrent = null;
                    ParseSelectList();
                    Match(Token.TokenEnum.TFrom);
                    tokCurrent = Match(Token.TokenEnum.TIdentifier);
                    // The table name is kept as scanned and later used directly as the DataSet
                    // table key.
                    m_oSymbolTable.TableName = tokCurrent.Lexeme;
                    tokLookAhead = m_oScanner.LookAheadOneToken();
                    if (Token.TokenEnum.TWhere == tokLookAhead.TokenID)
                    {
                        Match(Token.TokenEnum.TWhere);
                        ParseFilterExpression();
                        tokLookAhead = m_oScanner.LookAheadOneToken();
                    }
                    if (Token.TokenEnum.TOrder == tokLookAhead.TokenID)
                    {
                        ParseOrderByClause();
                        tokLookAhead = m_oScanner.LookAheadOneToken();
                    }
                    // The semicolon is optional. Whether or not it is present, ParseSqlStmt then
                    // demands end of input.
                    if (Token.TokenEnum.TSemicolon == tokLookAhead.TokenID)
                    {
                        Match(Token.TokenEnum.TSemicolon);
                    }
                }
                /// <summary>
                /// Records the next literal, then consumes it. With bAttrPriKeyValue set, string
                /// and numeric literals go to the key-value list of the current DELETE or UPDATE;
                /// otherwise they go to Values.
                /// </summary>
                private void ParseValueLiteral(bool bAttrPriKeyValue)
                {
                    Token tokLookAhead = m_oScanner.LookAheadOneToken();
                    switch (tokLookAhead.TokenID)
                    {
                        case Token.TokenEnum.TStringLiteral:
                            if (bAttrPriKeyValue)
                            {
                                if (SymbolTable.StmtTypeEnum.StmtDelete == m_oSymbolTable.StatementType)
                                {
                                    m_oSymbolTable.DeleteStmtAttributes.PrimaryKeyColumnValues.Add(tokLookAhead.Lexeme);
                                }
                                else if (SymbolTable.StmtTypeEnum.StmtUpdate == m_oSymbolTable.StatementType)
                                {
                                    m_oSymbolTable.UpdateStmtAttributes.PrimaryKeyColumnValues.Add(tokLookAhead.Lexeme);
                                }
                            }
                            else
                            {
                                m_oSymbolTable.Values.Add(tokLookAhead.Lexeme);
                            }
                            Match(Token.TokenEnum.TStringLiteral);
                            break;
                        case Token.TokenEnum.TNumericLiteral:
                            if (bAttrPriKeyValue)
                            {
                                if (SymbolTable.StmtTypeEnum.StmtDelete == m_oSymbolTable.StatementType)
                                {
                                    m_oSymbolTable.DeleteStmtAttributes.PrimaryKeyColumnValues.Add(tokLookAhead.Lexeme);
                                }
                                else if (SymbolTable.StmtTypeEnum.StmtUpdate == m_oSymbolTable.StatementType)
                                {
                                    m_oSymbolTable.UpdateStmtAttributes.PrimaryKeyColumnValues.Add(tokLookAhead.Lexeme);
                                }
                            }
                            else
                            {
                                m_oSymbolTable.Values.Add(tokLookAhead.Lexeme);
                            }
                            Match(Token.TokenEnum.TNumericLiteral);
                            break;
                        // TRUE and FALSE always go to Values, whatever the flag, as the bare
                        // keyword text.
                        case Token.TokenEnum.TTrue:
                            m_oSymbolTable.Values.Add(tokLookAhead.Lexeme);
                            Match(Token.TokenEnum.TTrue);
                            break;
                        case Token.TokenEnum.TFalse:
                            m_oSymbolTable.Values.Add(tokLookAhead.Lexeme);
                            Match(Token.TokenEnum.TFalse);
                            break;
                        default:
                            int nResID = 101;
                            Exception e = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                new ObroViaRes().GetString(nResID),
                                e.Source,
                e.StackTrace);
                    }
                }
                /// <summary>
                /// Reads one key assignment, plus a second one after AND. A third AND, or an OR, is
                /// left unconsumed and fails the final end-of-statement match.
                /// </summary>
                private void ParseUpdateWhereClause()
                {
                    ParseAssignmentExpr(true);
                    Token tokLookAhead = m_oScanner.LookAheadOneToken();
                    switch (tokLookAhead.TokenID)
                    {
                        case Token.TokenEnum.TAnd:
                            Match(Token.TokenEnum.TAnd);
                            ParseAssignmentExpr(true);
                            break;
                        default:
                            break;
                    }
                }
                /// <summary>
                /// Same one-or-two key pair grammar as the UPDATE WHERE clause, filling the DELETE
                /// key lists instead.
                /// </summary>
                private void ParseDeleteWhereClause()
                {
                    ParseAssignmentExpr(true);
                    Token tokLookAhead = m_oScanner.LookAheadOneToken();
                    switch (tokLookAhead.TokenID)
                    {
                        case Token.TokenEnum.TAnd:
                            Match(Token.TokenEnum.TAnd);
                            ParseAssignmentExpr(true);
                            break;
                        default:
                            break;
                    }
                }

                /* <AssignmentExpression> -> TID = <ValueLiteral> */
                private void ParseAssignmentExpr(bool bAttrPriKeyAssignExpr)
                {
                    // Handles Name = value. In a WHERE context the name is added to the key-column
                    // list of the statement kind and the value to the matching key-value list,
                    // keeping both at the same index; for any other statement kind the call
                    // throws.
                    Token tokCurrent = Match(Token.TokenEnum.TIdentifier);
                    if (bAttrPriKeyAssignExpr)
                    {
                        if (SymbolTable.StmtTypeEnum.StmtDelete == m_oSymbolTable.StatementType)
                        {
                            m_oSymbolTable.DeleteStmtAttributes.PrimaryKeyColumnNames.Add(tokCurrent.Lexeme);
                        }
                        else if (SymbolTable.StmtTypeEnum.StmtUpdate == m_oSymbolTable.StatementType)
                        {
                            m_oSymbolTable.UpdateStmtAttributes.PrimaryKeyColumnNames.Add(tokCurrent.Lexeme);
                        }
                        else
                        {
                            int nResID = 101;
                            Exception e = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                new ObroViaRes().GetString(nResID),
                                e.Source,
                e.StackTrace);
                        }
                    }
                    else /* the assinment expression list for the set in an update stmt */
                    {
                        // In a SET context the name goes to ColumnNames and ParseValueLiteral puts
                        // the value into Values, so the two lists stay in step.
                        m_oSymbolTable.ColumnNames.Add(tokCurrent.Lexeme);
                    }
                    /* handle with <RelOp> */
                    Match(Token.TokenEnum.TEqual);
                    /* handle <ValueLiteral> */
                    ParseValueLiteral(bAttrPriKeyAssignExpr);
                }
                /// <summary>
                /// Accepts one or two comma-separated assignments. After the first, only a comma,
                /// ';', WHERE or end of input may follow; a third assignment is left unconsumed and
                /// fails at the end-of-statement match.
                /// </summary>
                private void ParseUpdateSetClause()
                {
                    ParseAssignmentExpr(false);
                    Token tokLookAhead = m_oScanner.LookAheadOneToken();
                    switch (
                        tokLookAhead.TokenID)
                    {
                        case Token.TokenEnum.TComma:
                            Match(Token.TokenEnum.TComma);
                            ParseAssignmentExpr(false);
                            break;
                        // These tokens are only inspected here. ParseUpdateStmt and ParseSqlStmt
                        // consume them.
                        case Token.TokenEnum.TSemicolon:
                        case Token.TokenEnum.TWhere:
                        case Token.TokenEnum.TEOS:
                            break;
                        default:
                            int nResID = 101;
                            Exception e = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                new ObroViaRes().GetString(nResID),
                                e.Source,
                e.StackTrace);
                    }
                }
                /// <summary>
                /// UPDATE has already been matched by ParseSqlStmt, so parsing starts at the table
                /// name, followed by SET, the assignments, an optional WHERE and an optional ';'.
                /// </summary>
                private void ParseUpdateStmt()
                {
                    Token tokCurrent = null;
                    tokCurrent = Match(Token.TokenEnum.TIdentifier);
                    m_oSymbolTable.TableName = tokCurrent.Lexeme;
                    Match(Token.TokenEnum.TSet);
                    ParseUpdateSetClause();
                    tokCurrent = m_oScanner.LookAheadOneToken();
                    if (Token.TokenEnum.TWhere == tokCurrent.TokenID)
                    {
                        Match(Token.TokenEnum.TWhere);
                        // WhereEncountered decides in UpdateDataSet between a single key lookup
                        // and updating every row of the table.
                        m_oSymbolTable.UpdateStmtAttributes.WhereEncountered = true;
                        ParseUpdateWhereClause();
                    }
                    tokCurrent = m_oScanner.LookAheadOneToken();
                    if (Token.TokenEnum.TSemicolon == tokCurrent.TokenID)
                    {
                        Match(Token.TokenEnum.TSemicolon);
                    }
                }
                /// <summary>
                /// Requires FROM after DELETE, then the table, an optional WHERE with one or two
                /// key pairs, and an optional ';'. Without WHERE, DeleteFromDataSet deletes every
                /// row of the table.
                /// </summary>
                private void ParseDeleteStmt()
                {
                    Token tokLookAhead = null;
                    Token tokCurrent = null;
                    tokCurrent = Match(Token.TokenEnum.TFrom);
                    tokCurrent = Match(Token.TokenEnum.TIdentifier);
                    m_oSymbolTable.TableName = tokCurrent.Lexeme;
                    tokLookAhead = m_oScanner.LookAheadOneToken();
                    if (Token.TokenEnum.TWhere == tokLookAhead.TokenID)
                    {
                        Match(Token.TokenEnum.TWhere);
                        m_oSymbolTable.DeleteStmtAttributes.WhereEncountered = true;
                        ParseDeleteWhereClause();
                    }
                    tokLookAhead = m_oScanner.LookAheadOneToken();
                    if (Token.TokenEnum.TSemicolon == tokLookAhead.TokenID)
                    {
                        Match(Token.TokenEnum.TSemicolon);
                    }
                }
                /// <summary>
                /// Always throws OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE; no INSERT syntax is
                /// read here.
                /// </summary>
                void ParseInsertStmt()
                {
                    int nResID = 101;
                    Exception e = new Exception();
                    throw new ObroViaException(
                        ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                        new ObroViaRes().GetString(nResID),
                        e.Source,
            e.StackTrace);
                }
                /// <summary>
                /// utility used to replace a string case-insensitively.
                /// Note: The call to Regex.Escape has the unusual semantics
                /// that the embedded backslashes and other formerly effective
                /// "special" characters are escaped out of their special appetencies.
                /// </summary>
                /// <param name="strInput">the input string to be operated upon</param>
                /// <param name="strPattern">the pattern to look for within the input.</param>
                /// <param name="strReplacement"></param>
                /// <returns></returns>
                private string ReplaceNoCase(string strInput, string strPattern, string strReplacement)
                {
                    // Escaping makes the period in "Storage." match only a literal period rather
                    // than any character, so "StorageXMaxClusters" is not stripped. IgnoreCase
                    // lets "storage." match a table named Storage.
                    string strEscaped = System.Text.RegularExpressions.Regex.Escape(strPattern);
                    return System.Text.RegularExpressions.Regex.Replace(
                    strInput,
                    strEscaped,
                    strReplacement,
                    System.Text.RegularExpressions.RegexOptions.IgnoreCase
                    );
                }
                #endregion
                /// <summary>
                /// Dispatches on the first token and sets StatementType before parsing the body,
                /// because ParseColumnRef, ParseAssignmentExpr and ParseValueLiteral consult it.
                /// INSERT, and any other leading token, raises OBROVIA_E_UNSUPPORTED_SQL.
                /// </summary>
                public void ParseSqlStmt()
                {
                    /* 
                     * Parse and create the DataReturnable 
                    */
                    Token tokLookAhead = m_oScanner.LookAheadOneToken();
                    switch (tokLookAhead.TokenID)
                    {
                        case Token.TokenEnum.TSelect:
                            m_oSymbolTable.StatementType = SymbolTable.StmtTypeEnum.StmtSelect;
                            Match(Token.TokenEnum.TSelect);
                            ParseSelectStmt();
                            // Demanding end of input makes trailing tokens after the statement and
                            // its optional ';' raise the mismatch error, so only a single
                            // statement is accepted.
                            Match(Token.TokenEnum.TEOS);
                            break;
                        case Token.TokenEnum.TUpdate:
                            m_oSymbolTable.StatementType = SymbolTable.StmtTypeEnum.StmtUpdate;
                            Match(Token.TokenEnum.TUpdate);
                            ParseUpdateStmt();
                            Match(Token.TokenEnum.TEOS);
                            break;
                        case Token.TokenEnum.TDelete:
                            m_oSymbolTable.StatementType = SymbolTable.StmtTypeEnum.StmtDelete;
                            Match(Token.TokenEnum.TDelete);
                            ParseDeleteStmt();
                            Match(Token.TokenEnum.TEOS);
                            break;
                        case Token.TokenEnum.TInsert:
                            int nResID_1 = 101;
                            Exception e1 = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_SQL,
                                new ObroViaRes().GetString(nResID_1),
                                e1.Source,
                e1.StackTrace);
                        default:
                            int nResID = 101;
                            Exception e = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_SQL,
                                new ObroViaRes().GetString(nResID),
                                e.Source,
                e.StackTrace);
                    }
                }
            }
            /// <summary>
            /// Carries out a parsed statement against the connection's DataSet. SELECT results are
            /// copied into a separate DataSet, while UPDATE and DELETE change rows of the shared
            /// DataSet directly and leave them for Close to save.
            /// </summary>
            internal class Executor
            {
                public Executor(SymbolTable oSymbolTable, DataSet oDataSet)
                {
                    m_oSymbolTable = oSymbolTable;
                    // This is the connection's own DataSet, not a copy, so UPDATE and DELETE
                    // changes are visible to every later statement on the connection.
                    m_oDataSet = oDataSet;
                    m_oDataSetSelectResults = null;
                    m_oSelectListColumns = null;
                }
                private SymbolTable m_oSymbolTable;
                private DataSet m_oDataSet;
                /// <summary>
                /// Replaced by each GetSelectedDataRows call. It holds the returned rows and their
                /// pruned columns, and it is null until a select has run.
                /// </summary>
                private DataSet m_oDataSetSelectResults;
                /// <summary>
                /// Null until GetSelectedDataRows has run; GetDataReader reads it right after that
                /// call.
                /// </summary>
                private DataColumnCollection m_oSelectListColumns;
                /// <summary>
                /// Exposes the selected columns collection so that it may be accessed 
                /// by other code during code process.
                /// </summary>
                public DataColumnCollection SelectListColumns
                {
                    get
                    {
                        return m_oSelectListColumns;
                    }
                }
                /// <summary>
                /// Analyzes the Select list from the SymbolTable and determines the
                /// return datacolumns and their types.
                /// </summary>
                private DataColumnCollection GetSelectedDataColumnCollection()
                {
                    // Works on the copy made by GetSelectedDataRows, not on the shared DataSet, so
                    // removing columns changes only the returned rows. For a table with Id, Name
                    // and Size and "SELECT Name, [size]", Id is removed and Name and Size remain.
                    DataColumnCollection dataColumns;
                    ArrayList colsToRemove;
                    if (SymbolTable.StmtTypeEnum.StmtSelect != m_oSymbolTable.StatementType)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    if (null == m_oSymbolTable.TableName ||
                        m_oSymbolTable.TableName.Length < 1)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                            "",
                            e.Source,
                e.StackTrace);
                    }

                    // Throws when called before GetSelectedDataRows has built the copy.
                    if (null == m_oDataSetSelectResults)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    // Get the data columns collection.
                    dataColumns = m_oDataSetSelectResults.Tables[m_oSymbolTable.TableName].Columns;
                    // Names are gathered first and removed afterwards, because removing from the
                    // collection while a foreach enumerates it would throw.
                    colsToRemove = new ArrayList();

                    /* loop through the symbol table Select list components 
                     * and pull out all of the unselected columns. */
                    if (!m_oSymbolTable.SelectStmtAttributes.SelectAllColumns)
                    {
                        // Each table column is kept only if some select-list entry names it,
                        // ignoring case and brackets.
                        foreach (DataColumn oDataColumn in dataColumns)
                        {
                            string strColumnNameCurrent = oDataColumn.ColumnName;
                            if (!m_oSymbolTable.IsColumnInColumns(strColumnNameCurrent))
                            {
                                colsToRemove.Add(strColumnNameCurrent);
                            }
                        }
                        // The copy's key is not needed by the reader and would block removing a key column.
                        m_oDataSetSelectResults.Tables[m_oSymbolTable.TableName].PrimaryKey = null;
                        int nColsToRemoveCount = colsToRemove.Count;
                        for (int i = 0; i < nColsToRemoveCount; i++)
                        {
                            dataColumns.Remove((string)colsToRemove[i]);
                        }
                    }
                    // If no selected name matches any column, nothing is left, and the select
                    // fails instead of returning rows without columns.
                    if (dataColumns.Count < 1)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    return dataColumns;
                }
                // strips quotes before calling set, and converts proper strings for boolean
                // types
                private string FormatValue(Type oType, string strValue)
                {
                    // A value that starts with a quote is unquoted. The result stays a string, and
                    // the row assignment converts it to the column's type.
                    string strValueTemp = strValue;
                    if (strValueTemp.StartsWith("'"))
                        strValueTemp = ElideSingleQuotes(strValueTemp);
                    string strTypeName = oType.Name.ToLowerInvariant();
                    if (null != strTypeName &&
                    "boolean" == strTypeName)
                    {
                        // For a Boolean column, every value except "0" and "false", in any case,
                        // becomes "True". So 'No' becomes "True", while 0 and FALSE become
                        // "False".
                        string strValueLower = strValueTemp.ToLowerInvariant();
                        strValueTemp = (("0" != strValueLower &&
                               "false" != strValueLower) ? true : false).ToString();
                    }
                    return strValueTemp;
                }
                /// <summary>
                /// A method to obtain the row set produced by the select expression.
                /// This is a virtual table in the general sense, but due to the semantics
                /// afforded the results of a select statement in this particular case,
                /// the select statement returns a deep copy of the applicable rows.
                /// </summary>
                /// <returns>a data row collection of the select statement</returns>
                public DataRow[] GetSelectedDataRows()
                {
                    if (SymbolTable.StmtTypeEnum.StmtSelect != m_oSymbolTable.StatementType)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    if (null == m_oSymbolTable.TableName ||
                        m_oSymbolTable.TableName.Length < 1)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_CONTAIN_SELECT_CLAUSE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    // Perform the select using c# code on the dataset.
                    DataRow[] oSelectedRows = null;
                    // DataTable.Select applies the raw WHERE text and the sort string. Rows
                    // already marked deleted by an earlier DELETE are excluded from its result.
                    oSelectedRows = m_oDataSet.Tables[m_oSymbolTable.TableName].Select(
                        m_oSymbolTable.SelectStmtAttributes.FilterExpression,
                        m_oSymbolTable.SelectStmtAttributes.SortExpression);
                    // The limit is applied after filtering and sorting, so TOP 3 over 10 matching
                    // rows keeps the first 3 in sort order. A count at or above the number of rows
                    // leaves the array unchanged.
                    if (m_oSymbolTable.TopRowCount.HasTopRowCount)
                    {
                        if (m_oSymbolTable.TopRowCount.RowCount < oSelectedRows.Length)
                        {
                            DataRow[] oLimitedRows = new DataRow[m_oSymbolTable.TopRowCount.RowCount];
                            Array.Copy(oSelectedRows, oLimitedRows, m_oSymbolTable.TopRowCount.RowCount);
                            oSelectedRows = oLimitedRows;
                        }
                    }
                    // Reading the whole DataSet's schema gives the copy every table, column type
                    // and constraint, so Merge can place the selected rows into the matching table
                    // of the copy.
                    m_oDataSetSelectResults = new DataSet();
                    // The schema string is encoded as UTF-16 bytes so ReadXmlSchema can read it
                    // from a memory stream.
                    MemoryStream sSchemaStream = new System.IO.MemoryStream(Encoding.Unicode.GetBytes(m_oDataSet.GetXmlSchema()));
                    m_oDataSetSelectResults.ReadXmlSchema(sSchemaStream);
                    // Merging rows brings them in with their row state. The final Select returns
                    // the copy's rows in the requested sort order.
                    m_oDataSetSelectResults.Merge(oSelectedRows);
                    // The copy is sorted before pruning, since the sort column may not be selected.
                    DataRow[] oResultRows = m_oDataSetSelectResults.Tables[m_oSymbolTable.TableName].Select(
                        null,
                        m_oSymbolTable.SelectStmtAttributes.SortExpression);
                    // Sets SelectListColumns for GetDataReader. The returned rows share the pruned
                    // table, so they expose only the selected columns.
                    m_oSelectListColumns = GetSelectedDataColumnCollection();
                    return oResultRows;
                }
                /// <summary>
                /// Applies the SET assignments to the shared DataSet. With WHERE, the WHERE columns
                /// must form, or become, the table's primary key, and at most one row found by that
                /// key is changed. Without WHERE, every row not marked deleted is changed.
                /// </summary>
                public void UpdateDataSet()
                {
                    if (SymbolTable.StmtTypeEnum.StmtUpdate != m_oSymbolTable.StatementType)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    if (null == m_oSymbolTable.TableName || m_oSymbolTable.TableName.Length < 1)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    // Each SET column needs a value at the same index, so lists of different
                    // lengths are rejected before any row changes.
                    if (m_oSymbolTable.ColumnNames.Count != m_oSymbolTable.Values.Count)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    DataTable dataTableDstAry = m_oDataSet.Tables[m_oSymbolTable.TableName];
                    if (m_oSymbolTable.UpdateStmtAttributes.WhereEncountered)
                    {
                        int nPriCount = m_oSymbolTable.UpdateStmtAttributes.PrimaryKeyColumnNames.Count;
                        // WhereEncountered with no key pairs cannot come from the parser's WHERE
                        // grammar, but it is still rejected here before the key is touched.
                        if (nPriCount < 1)
                        {
                            Exception e = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                "",
                                e.Source,
                e.StackTrace);
                        }
                        // make sure we've got the pri key setup for the datatable.
                        if (dataTableDstAry.PrimaryKey.Length < 1)
                        {
                            // A table without a primary key gets one built from the WHERE columns,
                            // in their written order. The key stays on the table for later
                            // statements, Close writes it with the schema, and assigning it fails
                            // if those columns hold duplicate values.
                            DataColumn[] dataColumnKey = new DataColumn[nPriCount];
                            for (int i = 0; i < nPriCount; i++)
                            {
                                dataColumnKey[i] =
                                dataTableDstAry.Columns[(string)m_oSymbolTable.UpdateStmtAttributes.PrimaryKeyColumnNames[i]];
                            }
                            dataTableDstAry.PrimaryKey = dataColumnKey;
                        }
                        // An existing key must have the same columns as the WHERE clause. Values
                        // are matched to key columns by position, so WHERE columns must follow
                        // the key's column order.
                        if (nPriCount != dataTableDstAry.PrimaryKey.Length ||
                            !KeyColumnsMatch(dataTableDstAry, m_oSymbolTable.UpdateStmtAttributes.PrimaryKeyColumnNames))
                        {
                            Exception e = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                "",
                                e.Source,
                e.StackTrace);
                        }
                        // Quoted values are unquoted, and numbers stay as digit strings. For WHERE
                        // Id = 7 AND Name = 'a''b', the key values are "7" and "a'b".
                        object[] primaryKeyValues = new object[nPriCount];
                        // there is a where clause
                        for (int i = 0; i < nPriCount; i++)
                        {
                            string s = (string)m_oSymbolTable.UpdateStmtAttributes.PrimaryKeyColumnValues[i];
                            if (s.StartsWith("'"))
                                primaryKeyValues[i] = ElideSingleQuotes(s);
                            else
                                primaryKeyValues[i] = s;
                        }
                        // Rows.Find uses the key index. When no row matches, the statement changes
                        // nothing and raises no error.
                        DataRow dataRowDst = dataTableDstAry.Rows.Find(primaryKeyValues);
                        if (null != dataRowDst)
                        {
                            char[] bracesToTrim = { '[', ']' };
                            string oColumnName = null;
                            for (int i = 0; i < m_oSymbolTable.ColumnNames.Count; i++)
                            {
                                // Brackets are stripped from SET names before lookup, so [Size]
                                // updates the Size column.
                                oColumnName =
                                   ((string)m_oSymbolTable.ColumnNames[i]).Trim(bracesToTrim);
                                DataColumn dataColumn = dataTableDstAry.Columns[oColumnName];
                                dataRowDst[oColumnName] =
                                FormatValue(dataColumn.DataType, (string)m_oSymbolTable.Values[i]);
                            }
                        }
                    }
                    else
                    {
                        // apply to all rows...
                        for (int j = 0; j < dataTableDstAry.Rows.Count; j++)
                        {
                            DataRow dataRowDst = dataTableDstAry.Rows[j];
                            // Deleted rows are skipped because reading or writing their values
                            // throws DeletedRowInaccessibleException.
                            if (DataRowState.Deleted == dataRowDst.RowState)
                                continue;
                            char[] bracesToTrim = { '[', ']' };
                            string oColumnName = null;
                            for (int i = 0; i < m_oSymbolTable.ColumnNames.Count; i++)
                            {
                                oColumnName =
                                   ((string)m_oSymbolTable.ColumnNames[i]).Trim(bracesToTrim);
                                DataColumn dataColumn = dataTableDstAry.Columns[oColumnName];
                                dataRowDst[oColumnName] =
                                FormatValue(dataColumn.DataType, (string)m_oSymbolTable.Values[i]);
                            }
                        }
                    }
                }
                public void DeleteFromDataSet()
                {
                    // Marks rows deleted in the shared DataSet rather than discarding them at
                    // once. HasChanges becomes true, and Close writes the file without them.
                    if (SymbolTable.StmtTypeEnum.StmtDelete != m_oSymbolTable.StatementType)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    if (null == m_oSymbolTable.TableName || m_oSymbolTable.TableName.Length < 1)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                            ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                            "",
                            e.Source,
                e.StackTrace);
                    }
                    // DELETE follows the same key rules as UPDATE: it sets up the key when none
                    // exists, requires the key columns to match, takes values by position, and does
                    // nothing when no row matches.
                    if (m_oSymbolTable.DeleteStmtAttributes.WhereEncountered)
                    {
                        int nPriCount = m_oSymbolTable.DeleteStmtAttributes.PrimaryKeyColumnNames.Count;
                        if (nPriCount < 1)
                        {
                            Exception e = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                "",
                                e.Source,
                e.StackTrace);
                        }
                        DataTable curTable = m_oDataSet.Tables[m_oSymbolTable.TableName];
                        // Same key setup as UpdateDataSet: the WHERE columns become the key when
                        // the table has none, and the key stays on the table afterwards.
                        if (curTable.PrimaryKey.Length < 1)
                        {
                            DataColumn[] dataColumnKey = new DataColumn[nPriCount];
                            for (int i = 0; i < nPriCount; i++)
                            {
                                dataColumnKey[i] =
                                curTable.Columns[(string)m_oSymbolTable.DeleteStmtAttributes.PrimaryKeyColumnNames[i]];
                            }
                            curTable.PrimaryKey = dataColumnKey;
                        }
                        if (nPriCount != curTable.PrimaryKey.Length ||
                            !KeyColumnsMatch(curTable, m_oSymbolTable.DeleteStmtAttributes.PrimaryKeyColumnNames))
                        {
                            Exception e = new Exception();
                            throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                "",
                                e.Source,
                e.StackTrace);
                        }
                        object[] primaryKeyValues = new object[nPriCount];
                        for (int i = 0; i < nPriCount; i++)
                        {
                            string s = (string)m_oSymbolTable.DeleteStmtAttributes.PrimaryKeyColumnValues[i];
                            if (s.StartsWith("'"))
                                primaryKeyValues[i] = ElideSingleQuotes(s);
                            else
                                primaryKeyValues[i] = s;
                        }
                        DataRow curRow = curTable.Rows.Find(primaryKeyValues);
                        if (null != curRow)
                        {
                            // Rows loaded from the file are Unchanged, so Delete only marks them,
                            // and they stay in Rows until AcceptChanges.
                            curRow.Delete();
                        }
                    }
                    else
                    {
                        /* delete of the whole table contents */
                        DataTable oTable = m_oDataSet.Tables[m_oSymbolTable.TableName];
                        // Walks backwards because Delete removes a row added since the last
                        // AcceptChanges from the collection outright, which would shift the
                        // indexes of later rows. Rows already deleted are skipped so none is
                        // deleted twice.
                        for (int i = oTable.Rows.Count - 1; i >= 0; i--)
                        {
                            if (DataRowState.Deleted != oTable.Rows[i].RowState)
                                oTable.Rows[i].Delete();
                        }
                    }
                }
                /// <summary>
                /// Builds one new row from ColumnNames and Values. Both lists must have the same
                /// length, equal to the table's column count; each value passes through
                /// FormatValue, and the row is added with state Added.
                /// </summary>
                public void InsertRowIntoDataSet()
                {
                    if (SymbolTable.StmtTypeEnum.StmtInsert != m_oSymbolTable.StatementType)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                "",
                                e.Source,
                    e.StackTrace);
                    }
                    if (null == m_oSymbolTable.TableName || m_oSymbolTable.TableName.Length < 1)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                "",
                                e.Source,
                    e.StackTrace);
                    }
                    if (m_oSymbolTable.ColumnNames.Count != m_oSymbolTable.Values.Count)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                "",
                                e.Source,
                    e.StackTrace);
                    }
                    // The check compares only counts, so a value has to be given for every column
                    // of the table, and none is left to its default.
                    if (m_oSymbolTable.ColumnNames.Count != m_oDataSet.Tables[m_oSymbolTable.TableName].Columns.Count)
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                "",
                                e.Source,
                    e.StackTrace);
                    }
                    DataTable table = m_oDataSet.Tables[m_oSymbolTable.TableName];
                    // NewRow gives a detached row with the table's schema and default values. It
                    // joins the table only at Rows.Add, which also enforces the table's
                    // constraints, such as a primary key.
                    DataRow curRow = table.NewRow();

                    char[] bracesToTrim = { '[', ']' };
                    char[] quotesToTrim = { '\'' };

                    for (int i = 0; i < m_oSymbolTable.ColumnNames.Count; i++)
                    {
                        // Brackets are trimmed from column names here as in UpdateDataSet; the
                        // quotes of values are handled by FormatValue.
                        string oColumnName = ((string)m_oSymbolTable.ColumnNames[i]).Trim(bracesToTrim);
                        DataColumn dataColumn = table.Columns[oColumnName];
                        curRow[oColumnName] =
                             FormatValue(dataColumn.DataType, (string)m_oSymbolTable.Values[i]);
                    }
                    table.Rows.Add(curRow);
                }
                /// <summary>
                /// Same dispatch as Connection.Execute. It returns 0 for every change statement and
                /// throws for any other statement type.
                /// </summary>
                public int ExecuteNonQuery()
                {
                    int retInt = 0;
                    if (SymbolTable.StmtTypeEnum.StmtUpdate ==
                        m_oSymbolTable.StatementType)
                    {
                        UpdateDataSet();
                        retInt = 0;
                    }
                    else if (SymbolTable.StmtTypeEnum.StmtDelete ==
                         m_oSymbolTable.StatementType)
                    {
                        DeleteFromDataSet();
                        retInt = 0;
                    }
                    else if (SymbolTable.StmtTypeEnum.StmtInsert ==
                         m_oSymbolTable.StatementType)
                    {
                        InsertRowIntoDataSet();
                        retInt = 0;
                    }
                    else
                    {
                        Exception e = new Exception();
                        throw new ObroViaException(
                                ObroViaErrorEnum.OBROVIA_E_SQL_MUST_BE_RESULTSET_OR_CHANGE,
                                "",
                                e.Source,
                    e.StackTrace);
                    }
                    return retInt;
                }
                /// <summary>
                /// Compares position by position: the WHERE column at index i, with brackets
                /// removed, must be the same DataColumn as key column i. With key (A, B), WHERE A =
                /// 1 AND B = 2 passes, while WHERE B = 2 AND A = 1 fails and the caller throws.
                /// Both callers check that the lengths are equal first, so aKey[i] is always in
                /// range.
                /// </summary>
                private static bool KeyColumnsMatch(DataTable oTable, ArrayList oKeyColumnNames)
                {
                    DataColumn[] aKey = oTable.PrimaryKey;
                    for (int i = 0; i < oKeyColumnNames.Count; i++)
                    {
                        if (oTable.Columns[((string)oKeyColumnNames[i]).Trim('[', ']')] != aKey[i])
                            return false;
                    }
                    return true;
                }
                /// <summary>
                /// Turns a quoted literal into its value. Trim drops every leading and trailing
                /// quote, then the loop keeps the first quote of each doubled pair and skips the
                /// second. For 'it''s', the trim leaves it''s and the loop yields it's; the literal
                /// '' yields an empty string.
                /// </summary>
                public static string ElideSingleQuotes(string strStringLiteral)
                {
                    char[] quotesToTrim = { '\'' };
                    StringBuilder strTemp = new StringBuilder();
                    string strUnquotedCurrent = strStringLiteral.Trim(quotesToTrim);
                    bool bInQuote = false;

                    for (int i = 0;
                     i < strUnquotedCurrent.Length;
                     i++)
                    {
                        char curChar = strUnquotedCurrent[i];
                        // bInQuote is set right after a quote is kept, so the very next quote is
                        // dropped. Any other character clears it, so quotes separated by other
                        // characters are each kept.
                        if ('\'' == curChar)
                        {
                            if (bInQuote)
                            {
                                bInQuote = false;
                            }
                            else
                            {
                                strTemp.Append(curChar);
                                bInQuote = true;
                            }
                        }
                        else
                        {
                            strTemp.Append(curChar);
                            bInQuote = false;
                        }
                    }
                    return strTemp.ToString();
                }
            }
        }
    }
}
