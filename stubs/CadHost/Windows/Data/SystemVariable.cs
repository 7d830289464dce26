// Stand-in for the CAD system: a system variable of the application as the user interface binds to it
// (its value, and a notice when it changes).
using System.ComponentModel;

namespace Autodesk.AutoCAD.Windows.Data
{
    public sealed class SystemVariable : INotifyPropertyChanged
    {
        private object value;

        internal SystemVariable(object value)
        {
            this.value = value;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public object Value
        {
            get { return value; }
            set
            {
                if (Equals(this.value, value))
                    return;
                this.value = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Value"));
            }
        }
    }
}
