// Stand-in for the CAD system: a ribbon button that stays pressed or not (the host's WPF ribbon
// library). A click, or code, sets IsChecked; each change calls OnCheckStateChanged.
namespace Autodesk.Windows
{
    public class RibbonToggleButton : RibbonButton
    {
        private bool isChecked;

        public bool IsChecked
        {
            get { return isChecked; }
            set
            {
                if (isChecked == value)
                    return;
                isChecked = value;
                NotifyPropertyChanged("IsChecked");
                OnCheckStateChanged();
            }
        }

        public override void CopyFrom(RibbonItem source)
        {
            base.CopyFrom(source);
            if (source is RibbonToggleButton button)
                isChecked = button.isChecked;
        }

        protected virtual void OnCheckStateChanged()
        {
        }
    }
}
