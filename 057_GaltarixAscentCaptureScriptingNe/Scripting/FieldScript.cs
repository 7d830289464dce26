using System;
using System.Globalization;
#if NETSCRIPTING
using BatchField = Galtarix.Capture.CaptureModule.InteropServices.IBatchField;
using IndexField = Galtarix.Capture.CaptureModule.InteropServices.IIndexField;

namespace Galtarix.AscentCapture.NetScripting
#else
using BatchField = Galtarix.AscentCaptureModule.BatchField;
using IndexField = Galtarix.AscentCaptureModule.IndexField;

namespace Galtarix.AscentCapture.Scripting
#endif
{
    /// <summary>
    /// Base of a field script, and the type of a document or folder script's field variables. The
    /// script host writes the field it serves (index or batch field, found by their types) and
    /// raises its events through the private Raise methods. The host's handlers of a document script
    /// ("Amount_FormatField") replace those of the variable through the Override methods. A field
    /// type's custom script falls back to the type's default script (_defaultScript) for an event
    /// it does not handle.
    /// </summary>
    public class FieldScript : ScriptBase
    {
        private IndexField m_oIndexField;
        private BatchField m_oBatchField;
        private FieldScript _defaultScript;

        public FieldScript()
        {
        }

        public FieldScript(bool bIsValidation, string strUserID, string strLocaleName)
            : base(bIsValidation, strUserID, strLocaleName)
        {
        }

        public event FormatFieldEventHandler FormatField;
        public event PreFieldEventHandler PreField;
        public event PostFieldEventHandler PostField;

        private void RaiseFieldFormattingEvent(FormatFieldEventArgs oArgs)
        {
            if (FormatField != null)
                FormatField(this, oArgs);
            else
                _defaultScript?.RaiseFieldFormattingEvent(oArgs);
        }

        private PreFieldEventArgs RaiseFieldPreProcessingEvent(object oField)
        {
            if (PreField == null && _defaultScript != null)
                return _defaultScript.RaiseFieldPreProcessingEvent(oField);
            var oArgs = new PreFieldEventArgs(oField);
            PreField?.Invoke(this, oArgs);
            return oArgs;
        }

        private void RaiseFieldPostProcessingEvent(object oField, string strEnteredValue)
        {
            if (PostField != null)
                PostField(this, new PostFieldEventArgs(oField, strEnteredValue));
            else
                _defaultScript?.RaiseFieldPostProcessingEvent(oField, strEnteredValue);
        }

        private void OverrideFieldFormattingEventHandler(FormatFieldEventHandler oHandler)
        {
            FormatField = oHandler;
        }

        private void OverrideFieldPreProcessingEventHandler(PreFieldEventHandler oHandler)
        {
            PreField = oHandler;
        }

        private void OverrideFieldPostProcessingEventHandler(PostFieldEventHandler oHandler)
        {
            PostField = oHandler;
        }

        // The checks of the field types, by name for the host's utility. Format rewrites the value
        // into its standard form; Validate only checks it. A blank value passes.

        private static bool FormatDecimal(ref string strValue, int nPrecision, int nScale)
        {
            if (!decimal.TryParse(strValue, NumberStyles.Number, CultureInfo.CurrentCulture, out decimal dValue))
                return IsBlank(strValue);
            dValue = Math.Round(dValue, nScale, MidpointRounding.AwayFromZero);
            if (Math.Truncate(Math.Abs(dValue)).ToString(CultureInfo.InvariantCulture).TrimStart('0').Length > nPrecision - nScale)
                return false;
            strValue = dValue.ToString("F" + nScale, CultureInfo.CurrentCulture);
            return true;
        }

        private static bool FormatDouble(ref string strValue)
        {
            if (!double.TryParse(strValue, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out double dValue)
                || double.IsInfinity(dValue))
                return IsBlank(strValue);
            strValue = dValue.ToString(CultureInfo.CurrentCulture);
            return true;
        }

        private static bool FormatReal(ref string strValue)
        {
            if (!float.TryParse(strValue, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out float fValue)
                || float.IsInfinity(fValue))
                return IsBlank(strValue);
            strValue = fValue.ToString(CultureInfo.CurrentCulture);
            return true;
        }

        private static bool FormatInteger(ref string strValue)
        {
            if (!int.TryParse(strValue, NumberStyles.Integer, CultureInfo.CurrentCulture, out int nValue))
                return IsBlank(strValue);
            strValue = nValue.ToString(CultureInfo.CurrentCulture);
            return true;
        }

        private static bool FormatSmallInteger(ref string strValue)
        {
            if (!short.TryParse(strValue, NumberStyles.Integer, CultureInfo.CurrentCulture, out short nValue))
                return IsBlank(strValue);
            strValue = nValue.ToString(CultureInfo.CurrentCulture);
            return true;
        }

        private static bool FormatDate(ref string strValue)
        {
            if (!DateTime.TryParse(strValue, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, out DateTime dtValue))
                return IsBlank(strValue);
            strValue = dtValue.ToString("d", CultureInfo.CurrentCulture);
            return true;
        }

        private static bool FormatTime(ref string strValue)
        {
            if (!DateTime.TryParse(strValue, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces | DateTimeStyles.NoCurrentDateDefault, out DateTime dtValue))
                return IsBlank(strValue);
            strValue = dtValue.ToString("T", CultureInfo.CurrentCulture);
            return true;
        }

        private static bool ValidateDecimal(ref string strValue, int nPrecision, int nScale)
        {
            string strCopy = strValue;
            return FormatDecimal(ref strCopy, nPrecision, nScale);
        }

        private static bool ValidateDouble(ref string strValue)
        {
            string strCopy = strValue;
            return FormatDouble(ref strCopy);
        }

        private static bool ValidateReal(ref string strValue)
        {
            string strCopy = strValue;
            return FormatReal(ref strCopy);
        }

        private static bool ValidateInteger(ref string strValue)
        {
            string strCopy = strValue;
            return FormatInteger(ref strCopy);
        }

        private static bool ValidateSmallInteger(ref string strValue)
        {
            string strCopy = strValue;
            return FormatSmallInteger(ref strCopy);
        }

        private static bool ValidateDate(ref string strValue)
        {
            string strCopy = strValue;
            return FormatDate(ref strCopy);
        }

        private static bool ValidateTime(ref string strValue)
        {
            string strCopy = strValue;
            return FormatTime(ref strCopy);
        }

        private static bool ValidateVarChar(ref string strValue, int nMaxLength)
        {
            return strValue == null || strValue.Length <= nMaxLength;
        }

        private static bool IsBlank(string strValue)
        {
            return string.IsNullOrWhiteSpace(strValue);
        }
    }
}
