/*
 * Declares the settings-dialog contract that SetByLayerCommand fills from its flags, shows and
 * reads back, and an enumeration of layer command identifiers.
 */
#pragma warning disable CS1591

namespace Autodesk.AutoCAD.LayerTools
{
    public interface ISetByLayerSettingsDialog
    {
        bool ColorToggle { get; set; }
        bool LinetypeToggle { get; set; }
        bool LineweightToggle { get; set; }
        bool MaterialToggle { get; set; }
        bool PlotStyleToggle { get; set; }
        bool TransparencyToggle { get; set; }

        void DisablePlotStyleToggle();
        bool Show();
    }

    public enum LayerCommand
    {
        /// <summary>
        /// Numbering starts at 1, so the members run from 1 to 14, and the default value 0 matches
        /// no member.
        /// </summary>
        LAYISO = 1,
        LAYOFF,
        LAYON,
        LAYCUR,
        LAYFRZ,
        LAYTHW,
        LAYLCK,
        LAYULK,
        LAYVPI,
        LAYMCH,
        LAYDEL,
        LAYMRG,
        COPYTOLAYER,
        LAYUNISO,
    }
}
