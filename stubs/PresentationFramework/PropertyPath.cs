// Stands in for WPF's System.Windows.PropertyPath (PresentationFramework), which Mono lacks: a
// property's name.
namespace System.Windows
{
    public sealed class PropertyPath
    {
        public PropertyPath(string path)
        {
            Path = path;
        }

        public string Path { get; set; }
    }
}
