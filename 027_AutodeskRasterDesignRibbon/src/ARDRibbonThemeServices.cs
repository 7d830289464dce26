using System.Linq;
using System.ComponentModel;

using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Windows.Data;

namespace Autodesk.RasterDesign.Ribbon
{
    /// <summary>
    /// Tracks the host's COLORTHEME system variable so ribbon icons can pick light or dark
    /// variants. The value is cached in a field and refreshed on every change of the variable.
    /// </summary>
    public class ARDRibbonThemeServices
    {
        #region Fields

        // Current Color Theme
        ColorThemeEnum mCurrentTheme;

        #endregion Fields


        #region Construction
        public ARDRibbonThemeServices()
        {
            // If the variable is not exposed, no handler is attached and the theme stays at the
            // default enum value.
            SystemVariable systemVariable = Application.UIBindings.SystemVariables["COLORTHEME"];
            if (systemVariable != null)
            {   // Attach event handler
                // The handler keeps this instance reachable for as long as the system variable
                // lives.
                systemVariable.PropertyChanged +=
                    new PropertyChangedEventHandler(NotifyColorThemeChanged);
                // Get current color theme
                mCurrentTheme = (ColorThemeEnum)(short)systemVariable.Value;
            }

        }

        /// <summary>
        /// Notify application when the color theme has changed from light to dark
        /// and vice versa
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Event args</param>
        internal void NotifyColorThemeChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only a SystemVariable sender carries the new value; any other sender leaves the
            // cached theme unchanged.
            SystemVariable systemVariable = sender as SystemVariable;
            if (systemVariable != null)
            {   // Get current color theme
                mCurrentTheme = (ColorThemeEnum)(short)systemVariable.Value;
            }
        }


        /// <summary>
        /// Check whether the dark color theme is active
        /// </summary>
        /// <returns>True if the dark color theme is active in AutoCAD</returns>
        public bool IsDarkThemeActive()
        {
            // Any theme value other than dark counts as light.
            return (mCurrentTheme == ColorThemeEnum.ColorThemeDark);
        }

        #endregion Construction
    }
}
