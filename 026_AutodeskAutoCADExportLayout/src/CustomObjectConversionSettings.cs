/*
 * Holds conversion options, each false until set, and derives from them whether extended data is
 * needed.
 */
namespace Autodesk.AutoCAD.ExportLayout
{
    public class CustomObjectConversionSettings
    {
        public bool TreatTextAsMText { get; set; }
        public bool AppendOriginalEntityClassName { get; set; }
        public bool AppendOriginalEntityHandle { get; set; }
        public bool AppendOriginalEntityXData { get; set; }

        // Note: to avoid confusion, this flag should not be public.
        internal bool NeedToAddXData {
            get
            {
                // Any one append option makes this true; TreatTextAsMText alone does not.
                return AppendOriginalEntityClassName
                || AppendOriginalEntityHandle
                || AppendOriginalEntityXData;
            }
        }

        public CustomObjectConversionSettings() { }
    }
}
