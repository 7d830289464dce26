// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.Utils
{
    /// <summary>Which appearance settings are in use.</summary>
    public class AppearanceOptions
    {
        public bool UseBackColor { get; set; }

        public bool UseForeColor { get; set; }

        public bool UseFont { get; set; }

        public bool UseTextOptions { get; set; }
    }
}
