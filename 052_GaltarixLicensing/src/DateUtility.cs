namespace Galtarix.Licensing
{
    using System;
    using Galtarix.Licensing.Activation.Constants;

    /// <summary>
    /// Various time functions required by the licensing API (legacy from v3.x)
    /// </summary>
    internal class DateUtility
    {
        /// <summary>
        /// Gets you the current UTC date/time.
        /// </summary>
        public static Func<DateTime> UtcNow = () => DateTime.UtcNow;

        /// <summary>
        /// The OLE automation base date.
        /// </summary>
        public static DateTime OleEpoch = new DateTime(1899, 12, 30, 0, 0, 0, 0);

        #region Public Methods

        /// <summary>
        /// Get a date and convert it to the XML format for passing to blobs, service packs etc.
        /// </summary>
        /// <param name="nowOne">A date value.</param>
        /// <returns>The date in yyyyMMdd format.</returns>
        public static string FormatDate(DateTime? nowOne)
        {
            // Both null and DateTime.MinValue mean no date and format as "never.", which ParseDate
            // does not accept.
            if (nowOne == null || nowOne == DateTime.MinValue)
            {
                return "never.";
            }

            return string.Format("{0:yyyyMMdd}", nowOne);
        }

        /// <summary>
        /// Parses a date given in yyyyMMdd format.
        /// </summary>
        /// <param name="nowOne">String version of the XML date to parse out.</param>
        /// <returns>The parsed date.</returns>
        public static DateTime ParseDate(string nowOne)
        {
            int nowTwo;
            // The length is checked before Trim, so padded input with eight digits fails. Signed
            // text like "+2024011" can pass TryParse.
            if (string.IsNullOrEmpty(nowOne) || nowOne.Length != 8 || !int.TryParse(nowOne.Trim(), out nowTwo))
            {
                throw new LicenseException(typeof(DateUtility), SALicErrorCodes.BadDate);
            }

            // Splits the number into year, month and day, e.g. 20240315 gives 2024, 3, 15. An
            // impossible month or day makes the DateTime constructor throw
            // ArgumentOutOfRangeException, not LicenseException.
            DateTime result = new DateTime(nowTwo / 10000, (nowTwo % 10000) / 100, nowTwo % 100);
            return result;
        }

        /// <summary>
        /// Get the current UTC time.
        /// </summary>
        /// <returns>Today in the UTC timezone</returns>
        public static DateTime UtcToday()
        {
            // UtcNow is a replaceable delegate so tests can fix the clock. The result has its time
            // dropped, and its Kind is Unspecified, not Utc.
            DateTime temp = UtcNow();
            temp = new DateTime(temp.Year, temp.Month, temp.Day);
            return temp;
        }
        #endregion
    }
}
