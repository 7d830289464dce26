/*
 * COM-visible contract for the field types' checks: a Format and a Validate method for each
 * numeric, date and time type, plus Validate for text. Each takes the value by ref and returns a
 * bool. The decimal pair also takes precision and scale, and ValidateVarChar takes a maximum
 * length.
 */
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    /// <summary>
    /// The COM contract of NetScriptUtility: the field types' format and validate checks.
    /// </summary>
    [ComVisible(true)]
    public interface INetScriptUtility
    {
        bool FormatDecimal(ref string strValue, int nPrecision, int nScale);
        bool FormatDouble(ref string strValue);
        bool FormatReal(ref string strValue);
        bool FormatInteger(ref string strValue);
        bool FormatSmallInteger(ref string strValue);
        bool FormatDate(ref string strValue);
        bool FormatTime(ref string strValue);
        bool ValidateDecimal(ref string strValue, int nPrecision, int nScale);
        bool ValidateDouble(ref string strValue);
        bool ValidateReal(ref string strValue);
        bool ValidateInteger(ref string strValue);
        bool ValidateSmallInteger(ref string strValue);
        bool ValidateDate(ref string strValue);
        bool ValidateTime(ref string strValue);
        bool ValidateVarChar(ref string strValue, int nMaxLength);
    }
}
