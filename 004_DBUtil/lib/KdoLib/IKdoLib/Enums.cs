namespace Galtarix.IKdoLib
{
	/// <summary>How a KdoCommand's text is run: Auto treats a single word as a stored procedure.</summary>
	public enum CommandType
	{
		Auto = 0,
		KDO_CMD_TEXT = 1,
		KDO_CMD_STOREDPROCEDURE = 4
	}

	/// <summary>The type of a command parameter; Unknown takes it from the value.</summary>
	public enum ParameterType
	{
		Unknown = 0,
		KDOPRM_TYPE_STRING = 1,
		KDOPRM_TYPE_DATE = 2,
		KDOPRM_TYPE_LONG = 3
	}

	/// <summary>Schema levels of the capture databases (KGlobal.ServicePack); 0 is the first level.</summary>
	public enum DorvolinServicePackNum
	{
		DorvolinServicePack0 = 0,
		DorvolinServicePack1 = 1
	}
}
