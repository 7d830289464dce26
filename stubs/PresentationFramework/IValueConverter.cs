// Stand-in at run time under Mono for WPF's System.Windows.Data.IValueConverter (PresentationFramework), which Mono lacks: only the type, so that
// the classes that name it load; WPF's windows don't run here.
namespace System.Windows.Data
{
    public interface IValueConverter
    {
        object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture);

        object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture);
    }
}
