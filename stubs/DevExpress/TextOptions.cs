// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.Utils
{
    /// <summary>Text layout settings of an appearance.</summary>
    public class TextOptions
    {
        public WordWrap WordWrap { get; set; }
    }
}
