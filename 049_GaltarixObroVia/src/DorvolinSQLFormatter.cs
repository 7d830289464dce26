using System;
using System.Globalization;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Turns values into SQL literals through the formatter helper of one database system, and
	/// into the values that a provider parameter takes.
	/// </summary>
	internal class DorvolinSQLFormatter
	{
		private const string cm_strDateFormat = "yyyy-MM-dd HH:mm:ss";
		private const string cm_strTimeStampFormat = "yyyy-MM-dd HH:mm:ss.fff";
		private readonly IDorvolinSQLFormatterHelper m_oHelper;

		internal DorvolinSQLFormatter(IDorvolinSQLFormatterHelper oHelper)
		{
			m_oHelper = oHelper;
		}

		/// <summary>NULL, a quoted string, a boolean or date literal, or a number in invariant form.</summary>
		internal string Format(object oValue)
		{
			if (oValue == null || oValue is DBNull)
			{
				return "NULL";
			}
			if (oValue is string)
			{
				return m_oHelper.StringFormat((string)oValue);
			}
			if (oValue is bool)
			{
				return m_oHelper.BooleanFormat((bool)oValue);
			}
			if (oValue is DateTime)
			{
				return m_oHelper.DateFormat(((DateTime)oValue).ToString(cm_strDateFormat, CultureInfo.InvariantCulture));
			}
			return Convert.ToString(oValue, CultureInfo.InvariantCulture);
		}

		/// <summary>Formats oValue as eDataType; a timestamp keeps its milliseconds.</summary>
		internal string Format(ObroViaDataTypeEnum eDataType, object oValue)
		{
			if (eDataType == ObroViaDataTypeEnum.OBROVIA_DT_DATE_TIMESTAMP && oValue != null && !(oValue is DBNull))
			{
				string strDate = (oValue is DateTime)
					? ((DateTime)oValue).ToString(cm_strTimeStampFormat, CultureInfo.InvariantCulture)
					: Convert.ToString(oValue, CultureInfo.InvariantCulture);
				return m_oHelper.DateFormat(strDate);
			}
			return Format(oValue);
		}

		/// <summary>The value to bind for a parameter; null becomes DBNull.</summary>
		internal object FormatParameter(IDorvolinParameter oParameter)
		{
			return oParameter.Value ?? DBNull.Value;
		}
	}
}
