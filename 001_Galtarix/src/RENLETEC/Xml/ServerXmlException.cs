using System;
using System.IO;
using Galtarix.RENLETEC.Error;

namespace Galtarix.RENLETEC.Xml 
{
	/// <summary>
	/// This exception is thrown by the Profiles XML parser when it 
	/// encounters errors of any kind.
	/// </summary>
	[Serializable]
	public class ServerXmlException : DorvolinException
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="oSource">The object that detected the error.</param>
		/// <param name="oExc">Inner exception containing error that is occurring</param>
		public ServerXmlException(object oSource, Exception oExc) : 
			base(XmlRes.cm_strModuleID, oSource, 
			(int)ErrorsENUM.ParserError, new XmlRes().GetString((int)ErrorsENUM.ParserError), 
			DorvolinResourceManager.GetObjArray(oExc.Message), oExc) {}
        
        /// <summary>
        /// Constructor's another overload - allows inclusion of the originating file name
        /// </summary>
        /// <param name="oSource">The object that detected the error.</param>
        /// <param name="oFile">The originating file name</param>
        /// <param name="oExc">Inner exception containing error that is occurring</param>
        public ServerXmlException(object oSource, FileInfo oFile, Exception oExc) : 
            base(XmlRes.cm_strModuleID, oSource, 
            (int)ErrorsENUM.ParserError, new XmlRes().GetString((int)ErrorsENUM.ParserError), 
            DorvolinResourceManager.GetObjArray("(" + oFile.FullName + ") " + oExc.Message), oExc) { }

        public enum ErrorsENUM
        {
            ParserError = 115
        }
    }
}
