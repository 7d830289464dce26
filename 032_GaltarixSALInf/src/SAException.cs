/*
 * An exception that carries a module ID, a numeric error code and optional format arguments
 * alongside its message. The base message is stored unformatted. Reading Message prefixes
 * "moduleID: " and, when arguments exist, fills the placeholders at that point. For this reason
 * the copying constructors pass MessageUnformatted rather than Message. StackTrace, Source and
 * TargetSiteInternal fall back one level to InnerException when this exception has no value of its
 * own. Custom serialization stores the extra fields by name, so they survive a round trip.
 */
using System;
using System.Text;
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    [Serializable]
    [System.Reflection.Obfuscation( Exclude = true )]
    public class SAException : Exception, ISerializable
    {
        /// <summary>
        /// Comes from the caller, is copied from another SAException, or, for a wrapped exception,
        /// is taken from a COMException's ErrorCode or from this exception's own HResult.
        /// </summary>
        protected internal int m_nError;
        protected internal int m_nLineNumber;
        /// <summary>
        /// Format arguments applied to the base message by Message. When this is null, the text is
        /// returned as is and any braces in it are left untouched.
        /// </summary>
        protected internal object[] m_oaMessageArguments;

        /// <summary>
        /// The copy keeps the unformatted text and the arguments, so it formats the same way, and
        /// the source exception becomes its InnerException.
        /// </summary>
        public SAException( SAException oDorvolinExc ) : this( oDorvolinExc.MessageUnformatted, oDorvolinExc.MessageArguments, oDorvolinExc )
        {
        }

        /// <summary>
        /// Takes ModuleID and Error from the given exception but uses a new message and new
        /// arguments. Passing null for the exception throws NullReferenceException while the
        /// arguments to the chained constructor are evaluated.
        /// </summary>
        public SAException( string strMessage, object[] oArgArray, SAException oDorvolinExc )
            : this(oDorvolinExc.ModuleID, oDorvolinExc.Error, strMessage, oArgArray, (Exception) oDorvolinExc )
        {
        }

        /// <summary>
        /// An empty string means Message gets no module prefix.
        /// </summary>
        protected string m_strModuleID = "";

        public SAException( string strModuleID, int nError, string strMessage, object[] oArgArray, Exception oExc ) : base( strMessage, oExc )
        {
            m_strModuleID       = strModuleID;
            m_nError            = nError;
            m_oaMessageArguments= oArgArray;
        }

        /// <summary>
        /// Sets Source from a plain string. SALicSrvExceptionWcf.ToSAException uses this
        /// constructor to rebuild an exception from its wire fields.
        /// </summary>
        public SAException( string strModuleID, string strSource, int nError, string strMessage, object[] oArgArray, Exception oExc ) : base(strMessage, oExc)
        {
            Source = strSource;
            m_strModuleID = strModuleID;
            m_nError = nError;
            m_oaMessageArguments = oArgArray;
        }

        /// <summary>
        /// Passing null as the second argument selects the object-source overload below, which
        /// leaves Source unset and has no inner exception.
        /// </summary>
        public SAException( string strModuleID, int nError, string strMessage ) : this( strModuleID, null, nError, strMessage, null )
        {
        }

        public SAException( string strModuleID, object oSource, int nError, string strMessage ) : this(strModuleID, oSource, nError, strMessage, null )
        {
        }

        public SAException( string strModuleID, int nError, string strMessage, object[] oArgArray ) : this( strModuleID, null, nError, strMessage, oArgArray )
        {
        }

        /// <summary>
        /// Source becomes the full type name of the object passed in, not its value. For example,
        /// passing a SALicSrvRes instance gives "Galtarix.SAL.Inf.SALicSrvRes".
        /// </summary>
        public SAException( string strModuleID, object oSource, int nError, string strMessage, object[] oArgArray ) : base( strMessage )
        {
            if ( oSource != null )
            {
                Source = oSource.GetType().FullName;
            }

            m_strModuleID = strModuleID;
            m_nError = nError;
            m_oaMessageArguments = oArgArray;
        }

        /// <summary>
        /// Re-wraps an SAException under a new module ID. It keeps the error code, the arguments
        /// and the unformatted text, so formatting still happens only once.
        /// </summary>
        public SAException(string strModuleID, SAException oExc) : base(oExc.MessageUnformatted, oExc)
        {
            m_strModuleID = strModuleID;
            m_nError = oExc.Error;
            m_oaMessageArguments = oExc.MessageArguments;
        }

        /// <summary>
        /// Stores the wrapped exception's already-formatted Message with no arguments. For anything
        /// other than a COMException, the error code is the HResult of this new exception, not of
        /// oExc.
        /// </summary>
        public SAException(string strModuleID, Exception oExc) : base(oExc.Message, oExc)
        {
            m_strModuleID = strModuleID;

            if ( oExc is System.Runtime.InteropServices.COMException )
            {
                m_nError = ( (System.Runtime.InteropServices.COMException) oExc ).ErrorCode;
            }
            else
            {
                m_nError = HResult;
            }

            m_oaMessageArguments = null;
        }

        /// <summary>
        /// Custom attributes serialization: http://msdn.microsoft.com/en-us/library/ae36dwefx4dbv52dbt(VS.80).aspx
        /// </summary>

        protected SAException( SerializationInfo oInfo, StreamingContext oContext ) : base(oInfo, oContext)
        {
            // Reads the same four names that GetObjectData writes. A stream missing any of them
            // makes SerializationInfo throw SerializationException.
            m_strModuleID  = oInfo.GetString("m_strModuleID");
            m_nError  = oInfo.GetInt32("m_nError");
            m_nLineNumber   = oInfo.GetInt32("m_nLineNumber");
            m_oaMessageArguments = (Object[])oInfo.GetValue("m_oaMessageArguments", new object[0].GetType());
        }
        public override void GetObjectData(SerializationInfo oInfo, StreamingContext oContext)
        {
            // The base call must come first so Exception's own fields, such as message and inner
            // exception, are stored with the extra ones.
            base.GetObjectData(oInfo, oContext);

            oInfo.AddValue("m_strModuleID", m_strModuleID);
            oInfo.AddValue("m_nError", m_nError);
            oInfo.AddValue("m_nLineNumber", m_nLineNumber);
            oInfo.AddValue("m_oaMessageArguments", m_oaMessageArguments, new object[0].GetType());
        }

        //------------------------------------------------------------
        #region Property Accessors
        public int                  Error                   { get{ return m_nError; } }

        public string               ModuleID                { get{ return m_strModuleID; } }

        /// <summary>
        /// Gets the original unformatted exception's message.
        /// </summary>
        public string               MessageUnformatted      { get{ return base.Message; } }

        /// <summary>
        /// For example, Error 12, module "X" and base text "bad" give "[12] X: bad".
        /// </summary>
        public string               MessageWithNumber       { get{ return "[" + Error + "] " + Message; } }

        public object[]             MessageArguments      { get{ return m_oaMessageArguments; } }

        public virtual System.Reflection.MethodBase TargetSiteInternal
        {
            get
            {
                System.Reflection.MethodBase method = TargetSite;
                if ( null == method )
                {
                    if ( null != InnerException )
                    {
                        method = InnerException.TargetSite;
                    }
                }
                return method;
            }
        }
        #endregion  // Property Accessors

        //------------------------------------------------------------
        #region Message Processing

        public override string Message
        {
            get
            {
                // With module "SALicSrv", base text "Key {0}" and arguments {"7"}, this returns
                // "SALicSrv: Key 7". A placeholder index beyond the argument count makes
                // AppendFormat throw FormatException.
                if ( null == m_oaMessageArguments )
                {
                    return GetModuleID() + base.Message;
                }
                else
                {
                    return new System.Text.StringBuilder().AppendFormat( GetModuleID() + base.Message, m_oaMessageArguments ).ToString();
                }
            }
        }

        public override string StackTrace
        {
            get
            {
                string a = base.StackTrace;
                // An exception that was created but never thrown has no stack trace of its own, so
                // the inner exception's trace is shown instead.
                if ( ( null == a ) || ( 0 == a.Length ) )
                {
                    if ( null != InnerException )
                    {
                        a = InnerException.StackTrace;
                    }
                }
                return a;
            }
        }

        public override string Source
        {
            get
            {
                string a = base.Source;
                if ( ( null == a ) || ( 0 == a.Length ) )
                {
                    if ( null != InnerException )
                    {
                        a = InnerException.Source;
                    }
                }
                return a;
            }
        }

        protected string GetModuleID()
        {
            // Throws NullReferenceException if a constructor stored a null module ID.
            if ( m_strModuleID.Length > 0 )
            {
                return m_strModuleID + ": ";
            }
            return "";
        }

        #endregion  // Message Processing
        //------------------------------------------------------------
    }
}
