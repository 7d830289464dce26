using System;
using System.Data;
using Galtarix.IObroVia;
// .NET 2.0, VS2k5 only

namespace Galtarix.ObroVia.Dbms.Oracle
{
	/// <summary>
	/// Not CLS compliant, so consumers in some .NET languages may not be able to use every member.
	/// </summary>
	[CLSCompliant(false)]
	public interface IOracleDataProvider : IDataProvider
	{
	// Managed ODP.net driver:
		/// <summary>
		/// .NET 2.0-only optimized Oracle data provider -- it's managed, and won't run under nonnetwork folders properly.
		/// </summary>
		Enum CreateDbType();

		/// <summary>
		/// Gets the specific parameter type of the non-shared driver that is bound to the command object.  
		/// This function only matters in the cases where the wildcard driver path has been taken
		/// as the standard IDbCommand/IDbParameterObject wasn't the right one to use.
		/// </summary>
		/// <returns>System.Type, corresponding to actual executing driver, OR null if the 
		/// .NET 2.0-optimized data provider's path was taken instead.</returns>
		Type GetParameterType();

		/// <summary>
		/// Method to create a driver-specific parameter used on a specific typed-out IDbCommand object.
		/// </summary>
		/// <param name="oParameter">IDorvolinParameter containing relevant data for use in parameter creation.</param>
		/// <returns>IDbDataParameter object that can be executed on an IDbCommand object via the standard
		/// Parameters.Add() member function.</returns>
		IDbDataParameter CreateParameter(IDorvolinParameter oParameter);
		/// <summary>
		/// Adjusts the value of an already-created parameter in place.
		/// </summary>
		void		  FormatParameterValue(IDbDataParameter oParameter);

		/// <summary>
		/// Creates a parameter that receives a result set, as opposed to a scalar value.
		/// </summary>
		IDbDataParameter CreateResultSetParameter();

		/// <summary>
		/// nArrayBindCount sets how many rows one execution binds through array binding.
		/// </summary>
		IDbCommand CreateArrayBindCountCommand(IDbConnection oConnection, string strCommandText, int nArrayBindCount);

		/// <summary>
		/// Passed by ref, so an implementation may replace the parameter object. It fills
		/// nArrayBindCount null entries.
		/// </summary>
		void SetNullInsert(ref IDbDataParameter oParameter, int nArrayBindCount);
	} // interface IOracleDataProvider
} // Galtarix.ObroVia.Dbms.Oracle
