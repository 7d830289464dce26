/*
 * WPF value converter that maps a boolean to an opacity, 1.0 for true and 0.5 for false, so a
 * disabled ribbon element is drawn faded. It converts one way only, and ConvertBack throws.
 */
using System;

using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.RasterDesign.Constants;
using Autodesk.RasterDesign.ApplicationServices;
using Autodesk.RasterDesign.UI.Menus;
using Autodesk.Windows;
using System.Windows;
using AcWindows = Autodesk.Windows;


namespace Autodesk.RasterDesign.Ribbon
{
    public class ConvertIsEnabledToOpacity : System.Windows.Data.IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A null or non-boolean value makes the unboxing cast throw.
            return (bool)value ? 1.0 : 0.5;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException("ConvertIsEnabledToOpacity.ConvertBack");
        }
    }


}
