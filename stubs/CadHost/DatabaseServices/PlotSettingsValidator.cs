// Stand-in for the CAD system: sets the plot settings of a layout.
namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Stores settings without checks; AutoCAD's validator throws for device or media names it
    /// cannot find.
    /// </summary>
    public class PlotSettingsValidator
    {
        public static PlotSettingsValidator Current { get; } = new PlotSettingsValidator();

        public void SetPlotCentered(Layout layout, bool isCentered) => layout.PlotCentered = isCentered;

        public void SetPlotOrigin(Layout layout, Autodesk.AutoCAD.Geometry.Point2d origin) => layout.PlotOrigin = origin;

        public void SetPlotRotation(Layout layout, int rotation) => layout.PlotRotation = rotation;

        public void SetCurrentStyleSheet(Layout layout, string styleSheet) => layout.CurrentStyleSheet = styleSheet;

        public void SetPlotConfigurationName(Layout layout, string plotDeviceName, string mediaName)
        {
            layout.PlotConfigurationName = plotDeviceName;
            layout.CanonicalMediaName = mediaName ?? "";
        }
    }
}
