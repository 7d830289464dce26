// Stand-in for the CAD system: the host's colour picker control: a drop-down list of the palette's
// first seven colours (by index), ByLayer and ByBlock.
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.Internal
{
    public class TrueColorPicker : ComboBox
    {
        private static readonly string[] Names = { "ByBlock", "Red", "Yellow", "Green", "Cyan", "Blue", "Magenta", "White", "ByLayer" };

        public TrueColorPicker()
        {
            DropDownStyle = ComboBoxStyle.DropDownList;
            Items.AddRange(Names);
        }

        /// <summary>Selects the colour's item (ByLayer, ByBlock or index 1 to 7); another colour is added to the list.</summary>
        public void SetCurrentByColor(Color color)
        {
            string name = color.IsByLayer ? "ByLayer" : color.IsByBlock ? "ByBlock"
                : color.ColorMethod == ColorMethod.ByAci && color.ColorIndex < 8 ? Names[color.ColorIndex] : color.ToString();
            if (!Items.Contains(name))
                Items.Add(name);
            SelectedItem = name;
        }

        public Color GetCurrentItemColor()
        {
            string name = (string)SelectedItem ?? "ByLayer";
            int index = Names.ToList().IndexOf(name);
            return name == "ByLayer" ? Color.FromColorIndex(ColorMethod.ByLayer, 256) : name == "ByBlock" ? Color.FromColorIndex(ColorMethod.ByBlock, 0)
                : index > 0 ? Color.FromColorIndex(ColorMethod.ByAci, (short)index) : Color.Parse(name);
        }
    }
}
