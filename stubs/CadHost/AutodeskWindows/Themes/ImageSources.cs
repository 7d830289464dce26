// Stand-in for the CAD system: the theme's images by their resource name (the host's WPF ribbon library).
// The host's image resources are not here: the list is empty.
using System.Collections.Generic;

namespace Autodesk.Windows.Themes
{
    public class ImageSources
    {
        public IDictionary<string, System.Windows.Media.ImageSource> Images { get; } = new Dictionary<string, System.Windows.Media.ImageSource>();
    }
}
