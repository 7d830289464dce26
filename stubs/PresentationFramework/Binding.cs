// Stands in for WPF's System.Windows.Data.Binding (PresentationFramework), which Mono lacks: the path
// of the bound property and its source object, which the one who shows the value reads.
namespace System.Windows.Data
{
    public class Binding
    {
        public Binding(string path)
        {
            Path = new PropertyPath(path);
        }

        public object Source { get; set; }

        public PropertyPath Path { get; set; }
    }
}
