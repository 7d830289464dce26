// Stand-in at run time under Mono for WPF's System.Windows.SizeToContent (PresentationCore), which Mono lacks: only the type, so that
// the classes that name it load; WPF's windows don't run here.
namespace System.Windows
{
    public enum SizeToContent
    {
    }
}
