// Stand-in for the CAD system: an item of its ribbon (the host's WPF ribbon library). There is no
// ribbon window here: an item holds its state and tells its property changes, and the ribbon's calls
// (CopyFrom when it makes the live item from a definition, OnInitialized when the item's control is
// created) are made by whoever stands for the ribbon.
using System;
using System.ComponentModel;
using System.Windows.Media;

namespace Autodesk.Windows
{
    public class RibbonItem : INotifyPropertyChanged
    {
        private string text;
        private object toolTip;
        private bool isEnabled = true;
        // Kept as object so that items load where WPF is missing (Mono): only the image members need it.
        private object image, largeImage;

        public event PropertyChangedEventHandler PropertyChanged;

        public string Text
        {
            get { return text; }
            set { text = value; NotifyPropertyChanged("Text"); }
        }

        public object ToolTip
        {
            get { return toolTip; }
            set { toolTip = value; NotifyPropertyChanged("ToolTip"); }
        }

        public bool IsEnabled
        {
            get { return isEnabled; }
            set { isEnabled = value; NotifyPropertyChanged("IsEnabled"); }
        }

        public ImageSource Image
        {
            get { return (ImageSource)image; }
            set { image = value; NotifyPropertyChanged("Image"); }
        }

        public ImageSource LargeImage
        {
            get { return (ImageSource)largeImage; }
            set { largeImage = value; NotifyPropertyChanged("LargeImage"); }
        }

        /// <summary>Takes the shown properties of the definition that the ribbon makes this item from.</summary>
        public virtual void CopyFrom(RibbonItem source)
        {
            text = source.text;
            toolTip = source.toolTip;
            isEnabled = source.isEnabled;
            image = source.image;
            largeImage = source.largeImage;
        }

        protected void NotifyPropertyChanged(string propertyName)
        {
            OnPropertyChanged(propertyName);
        }

        protected virtual void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected virtual void OnInitialized(object sender, EventArgs e)
        {
        }

        /// <summary>The name under which a change of the large image is told.</summary>
        public const string LargeImagePropertyName = "LargeImage";
    }
}
