/*
 * Validates arguments that AutoLISP passes in a ResultBuffer. One method turns the buffer into a
 * TypedValue array with at least a required count; the other reads one entry as text. Both report
 * problems through an optional Editor, where null keeps them silent, and return false with a null
 * out value.
 */
namespace DwgIndxCoreMgd {
    using Autodesk.AutoCAD.DatabaseServices;
    using Autodesk.AutoCAD.EditorInput;
    using Autodesk.AutoCAD.Runtime;

    internal static class LispTools {
        // Given an I/O VPI/FAS4I parameter string (result buffer), try to
        // convert it to an array of TypedValue's, with the expected length.

        public static bool GetTypedValuesFromResultBuffers(out TypedValue [] tvArgsOut,
                                                    ResultBuffer rbArgs,
                                                    uint expectedCount,
                                                    Editor ed) {
            tvArgsOut = null;

            bool bGood = false;
            if (null == rbArgs) {
                ed?.WriteMessage("\n; error: no arguments specified");
            } else {
                TypedValue[] tvArgsIn = rbArgs.AsArray();
                // Extra arguments are accepted and the whole array is returned, so an expected
                // count of 2 passes with 3 values.
                if (tvArgsIn.Length < expectedCount) {
                    ed?.WriteMessage($"\n; error: too few arguments, expected {expectedCount}");
                } else {
                    tvArgsOut = tvArgsIn;
                    bGood = true;
                }
            }
            return bGood;
        }
        public static bool GetTypedValueText(
            out string textOut,
            TypedValue [] tvIn,
            uint index,
            Editor ed) {

            textOut = null;

            // The index is not range checked here; callers rely on the count already checked by
            // GetTypedValuesFromResultBuffers, otherwise the array access throws.
            TypedValue tv = tvIn[index];

            if ((short)LispDataType.Text != tv.TypeCode) {
                ed?.WriteMessage($"\n; error: #{index}: expected string/text argument");
                return false;
            }
            textOut = tv.Value.ToString();

            return true;
        }
    }
}
