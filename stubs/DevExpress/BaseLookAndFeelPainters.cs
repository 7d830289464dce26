// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Drawing;
using DevExpress.Utils.Drawing;

namespace DevExpress.LookAndFeel
{
    /// <summary>The painters of a look and feel; each skin gets its own base colour.</summary>
    public class BaseLookAndFeelPainters
    {
        internal BaseLookAndFeelPainters(string skinName)
        {
            // A colour derived from the skin's name, so that skins draw distinct previews.
            int hash = (skinName ?? string.Empty).GetHashCode();
            Color color = Color.FromArgb(255, 128 + (hash & 0x7F), 128 + ((hash >> 8) & 0x7F), 128 + ((hash >> 16) & 0x7F));
            GroupPanel = new ObjectPainter(0, color);
            Border = new ObjectPainter(1, color);
            Button = new ObjectPainter(2, color);
        }

        public ObjectPainter GroupPanel { get; private set; }

        public ObjectPainter Border { get; private set; }

        public ObjectPainter Button { get; private set; }
    }
}
