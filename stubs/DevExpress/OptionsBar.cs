// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
namespace DevExpress.XtraBars
{
    /// <summary>Behaviour settings of a bar.</summary>
    public class OptionsBar
    {
        public bool AllowQuickCustomization { get; set; }

        public bool DisableClose { get; set; }

        public bool DisableCustomization { get; set; }

        public bool DrawDragBorder { get; set; }

        public bool MultiLine { get; set; }

        public bool RotateWhenVertical { get; set; }

        public bool UseWholeRow { get; set; }
    }
}
