/*
 * Reads the DB2 server version through a connection and maps it to a DorvolinVersionEnum level. It
 * opens and closes the connection around the reads only when the connection was not already open.
 * The major version comes from SysIBM.SysVersions, and for release 901 the fix pack number from
 * SysIbmAdm.Env_Inst_Info decides the level.
 */
using System;
using Galtarix.IObroVia;
namespace Galtarix.ObroVia.Dbms.IbmDb2
{
	/// <summary>
	/// Reads the DB2 server version.
	/// </summary>
	internal class Version
	{
		private IDorvolinConnection m_oConnection;

		internal Version(IDorvolinConnection oConnection)
		{
			m_oConnection = oConnection;
		}

		internal DorvolinVersionEnum DorvolinVersion
		{
			get
			{
				DorvolinVersionEnum oDorvolinVersion = DorvolinVersionEnum.KFXVER_NONE;
				// Remembering the open state keeps an already open connection open for the caller.
				bool bIsOpen = m_oConnection.IsOpen();
				if (!bIsOpen)
				{
					m_oConnection.Open();
					oDorvolinVersion = ReadVersion();
					m_oConnection.Close();
				}
				else
				{
					oDorvolinVersion = ReadVersion();
				}
				return oDorvolinVersion;
			}
		}

		protected virtual DorvolinVersionEnum ReadVersion()
		{
			DorvolinVersionEnum oDorvolinVersion = DorvolinVersionEnum.KFXVER_NONE;
			// A value of 901 needs fix pack 2 or later for the higher level, any larger value gets
			// that level outright, and a lower value or no row stays KFXVER_NONE.
			int iMajorVersion = ReadMajorVersion();

			// determine DORVOLIN version INTERACTION Enhancement level 1
			if (iMajorVersion==0901)
			{
				int iServicePackNumber = ReadServicePackNumber();
				if (iServicePackNumber >= 2)
				{
					oDorvolinVersion = DorvolinVersionEnum.KFXVER_901_IE_1_SP_2;
				}
			} 
			else if (iMajorVersion>0901)
			{
				oDorvolinVersion = DorvolinVersionEnum.KFXVER_901_IE_1_SP_2;
			}

			return oDorvolinVersion;
		}

		protected virtual int ReadMajorVersion()
		{
			int iMajorVersion = 0;
			IDorvolinDataReader oDataReader = m_oConnection.GetDataReader("SELECT MAX( VersionNumber ) FROM SysIBM.SysVersions;");
			if (!oDataReader.IsEOF())
			{
				// Integer division by 10000 drops the low four digits; for example, 9010200 gives
				// 901.
				iMajorVersion = (int)(oDataReader.GetFieldValue(0)) / 10000;
			}					
			oDataReader.CloseReader();
			return iMajorVersion;
		}

		protected virtual int ReadServicePackNumber()
		{
			int iServicePackNumber = 0;
			IDorvolinDataReader oDataReader = m_oConnection.GetDataReader("SELECT MAX( FIXPACK_NUM ) FROM SysIbmAdm.Env_Inst_Info;");
			if (!oDataReader.IsEOF())
			{
				iServicePackNumber = (int)(oDataReader.GetFieldValue(0));
			}					
			oDataReader.CloseReader();
			return iServicePackNumber;
		}
	} // Version
}
