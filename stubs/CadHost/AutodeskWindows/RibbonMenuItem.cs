// Stand-in for the CAD system: an item of a drop-down menu (the host's WPF ribbon library). Its text may
// be bound (TextBinding, a WPF binding kept as object so that the item loads where WPF is missing): the
// text is then the bound property of the binding's source.
using System.Windows.Input;

namespace Autodesk.Windows
{
    public class RibbonMenuItem : RibbonCommandItem
    {
        public object TextBinding { get; set; }

        public ICommand CommandHandler { get; set; }

        internal new string Text
        {
            get
            {
                if (TextBinding == null)
                    return base.Text;
                object source = Member(TextBinding, "Source");
                string path = (string)Member(Member(TextBinding, "Path"), "Path");
                return source?.GetType().GetProperty(path)?.GetValue(source)?.ToString();
            }
        }

        private static object Member(object o, string name) => o.GetType().GetProperty(name).GetValue(o);
    }
}
