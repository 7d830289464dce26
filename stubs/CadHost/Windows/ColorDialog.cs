// Stand-in for the CAD system: its colour dialog. Plug-ins also use it to turn a stored colour into
// one they can paint with (through Color), which is all that is called of it.
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.Windows
{
    public class ColorDialog
    {
        public bool IncludeByBlockByLayer { get; set; } = true;

        public Color Color { get; set; }

        [System.Flags]
        public enum ColorTabs
        {
            ACITab = 1,
            TrueColorTab = 2,
            ColorBookTab = 4,
        }

        /// <summary>The tabs that the dialog shows (the stand-in shows one colour list).</summary>
        public void SetDialogTabs(ColorTabs tabs)
        {
        }

        /// <summary>The host's colour dialog: the stand-in's is the WinForms colour dialog (true colours).</summary>
        public bool? ShowModal()
        {
            using (var dialog = new System.Windows.Forms.ColorDialog { Color = Color?.ColorValue ?? System.Drawing.Color.White })
            {
                if (dialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                    return false;
                Color = Color.FromColor(dialog.Color);
                return true;
            }
        }
    }
}
