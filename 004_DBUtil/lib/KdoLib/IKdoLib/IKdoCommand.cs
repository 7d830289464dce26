namespace Galtarix.IKdoLib
{
	/// <summary>A command on a KdoDatabase: SQL text or a stored procedure with parameters.</summary>
	public interface IKdoCommand
	{
		KdoParameter AddParameter(string bstrName, object varValue, int lLength, ParameterType eType);
		int Execute(bool bWantReturn);
		int ExecuteAsReader(bool bWantReturn);
		KdoRecordset OpenRecordset();
		object get_ParameterValue(int lParameter);
		KdoDatabase Database { get; set; }
		string Command { get; set; }
		CommandType CommandType { get; set; }
		string StoredProcedure { set; }
		int ParameterCount { get; }
	}
}
