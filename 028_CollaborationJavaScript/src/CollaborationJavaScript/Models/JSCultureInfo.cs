/*
 * Holds a culture's name forms and its neutral flag as settable properties, with no behavior of
 * its own.
 */
namespace CollaborationJavaScript.Models
{
    public class JSCultureInfo
    {
        public string Name { get; set; }
        public string DisplayName { get; set; }
        public string ThreeLetterISOLanguageName { get; set; }
        public string TwoLetterISOLanguageName { get; set; }
        public bool IsNeutralCulture { get; set; }

    }
}
