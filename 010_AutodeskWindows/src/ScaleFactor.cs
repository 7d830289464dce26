using System.Windows;
using System.Windows.Markup;

namespace Autodesk.Windows
{
    /// <summary>
    /// Whether to apply a scale or undo one.
    /// </summary>
    public enum ScaleFactorAction
    {
        Scale,
        Restore
    }
    /// <summary>
    /// How an X/Y scale pair is reduced to one value.
    /// </summary>
    public enum ScaleFactorReduction
    {
        Average,
        Max,
        Min,
        X,
        Y
    }
    public enum ScaleFactorRounding
    {
        None,
        Ceiling,
        Floor,
        RoundAwayFromZero,
        RoundToEven,
        Truncate
    }
}
