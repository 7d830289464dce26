// Stand-in at run time under Mono for WPF's image base class: only the type, so that the ribbon
// items' image members (stubs/CadHost, part 048's overrides) load; no image is made here.
namespace System.Windows.Media
{
    public abstract class ImageSource
    {
    }
}
