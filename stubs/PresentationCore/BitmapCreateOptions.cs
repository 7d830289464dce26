// Stands in for WPF's System.Windows.Media.Imaging.BitmapCreateOptions (PresentationCore), which Mono lacks.
namespace System.Windows.Media.Imaging
{
    [Flags]
    public enum BitmapCreateOptions
    {
        None = 0,
        PreservePixelFormat = 1,
        DelayCreation = 2,
        IgnoreColorProfile = 4,
        IgnoreImageCache = 8
    }
}
