/*
 * WPF value converter that maps null or an empty string to Collapsed and any other value to
 * Visible. ConvertBack returns a new plain object instead of converting back.
 */
using System;
using System.Windows;
using System.Windows.Data;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    internal class StringToVisibility: IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Any non-string value counts as Visible, because the as-cast gives null, which does
            // not equal "".
            if (value == null || value as string == "")
                return Visibility.Collapsed;
            return Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return new object();
        }
    }
}
