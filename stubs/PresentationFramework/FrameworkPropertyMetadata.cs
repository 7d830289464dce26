// Stands in for WPF's System.Windows.FrameworkPropertyMetadata (PresentationFramework), which Mono
// lacks: a dependency property's change callback, as part 010's adaptive bitmap registers it.
namespace System.Windows
{
    public class FrameworkPropertyMetadata : PropertyMetadata
    {
        public FrameworkPropertyMetadata(PropertyChangedCallback propertyChangedCallback)
            : base(propertyChangedCallback)
        {
        }
    }
}
