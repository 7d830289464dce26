// Stand-in for the CAD system: the palettes' settings, which tell their changes (the host's WPF ribbon
// library).
using System.ComponentModel;

namespace Autodesk.Windows.Themes
{
    public class PaletteSettings : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        internal void OnPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
    }
}
