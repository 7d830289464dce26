// Stand-in for the CAD system: the small images shown beside the cursor. There is no cursor here; the
// images are only kept.
using System.Collections.Generic;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.EditorInput
{
    public class CursorBadgeUtilities
    {
        private readonly List<ImageBGRA32> images = new List<ImageBGRA32>();

        public void AddSupplementalCursorImage(ImageBGRA32 cursorImage, int priorityOrder)
        {
            images.Add(cursorImage);
        }

        public bool RemoveSupplementalCursorImage(ImageBGRA32 cursorImage)
        {
            return images.Remove(cursorImage);
        }
    }
}
