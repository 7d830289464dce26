/*
 * Holds the name, value, type, direction and length of one stored-procedure or function parameter
 * as settable COM-visible properties. ToString renders it as name=value, so a parameter named Id
 * that holds 5 gives Id=5.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// One parameter of a stored procedure or function call.
	/// </summary>
	[ComVisible(true)]
	[Guid("3B1E9D57-2F4C-4C3F-8E61-5A9C0D7B2E14")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("ObroVia.DorvolinParameter")]
	public class DorvolinParameter : IDorvolinParameter
	{
		public DorvolinParameter()
		{
			// DorvolinParameterDirection has no member for 0, so the default constructor sets
			// Input rather than leave an unnamed value.
			Direction = DorvolinParameterDirection.DorvolinParamInput;
		}

		public DorvolinParameter(string strName, object oValue, ObroViaDataTypeEnum eDataType, DorvolinParameterDirection eDirection, int nLength)
		{
			Name = strName;
			Value = oValue;
			DataType = eDataType;
			Direction = eDirection;
			Length = nLength;
		}

		public string Name { get; set; }
		public object Value { get; set; }
		public DorvolinParameterDirection Direction { get; set; }
		public ObroViaDataTypeEnum DataType { get; set; }
		public int Length { get; set; }

		public override string ToString()
		{
			return string.Format("{0}={1}", Name, Value);
		}
	}
}
