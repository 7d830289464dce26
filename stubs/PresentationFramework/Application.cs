// Stands in for WPF's System.Windows.Application (PresentationFramework), which Mono lacks: only the type, so that the classes
// that name it load (WPF's windows don't run here), and its resource streams. The WPF resource assemblies that pack://application addresses name are not in the
// project, and nothing here decodes or holds images: each address gives a blank (transparent) 16 by 16
// GIF image, as stubs/PresentationCore gives a blank bitmap.
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Resources;

namespace System.Windows
{
    public class Application
    {
        public static StreamResourceInfo GetResourceStream(Uri uriResource)
        {
            if (uriResource == null)
                throw new ArgumentNullException(nameof(uriResource));
            var stream = new MemoryStream();
            using (var blank = new Bitmap(16, 16))
                blank.Save(stream, ImageFormat.Gif);
            stream.Position = 0;
            return new StreamResourceInfo(stream, "image/gif");
        }
    }
}
