/*
 * Holds one compile-time string constant for other code to share.
 */
namespace Galtarix.SAL.Common
{
    public static class SALConstants
    {
        /// <summary>
        /// Being const, the value is compiled into each caller, so callers must be rebuilt after a
        /// change.
        /// </summary>
        public const string strEmpty = "";
    }
}
