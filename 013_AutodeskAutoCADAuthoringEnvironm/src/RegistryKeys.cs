namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// A class that defines names of keys that will be persisted in the
    /// windows registry. This is useful for Dialogs that store certain information
    /// to be reused between invokations
    /// </summary>
    ///
    internal class RegistryKeys
    {
        ///
        /// <summary>
        /// The registry key name for dialogs
        /// </summary>
        ///
        public static string Dialogs = "Dialogs";

        ///
        /// <summary>
        /// The registry key name for dialog rectangles
        /// </summary>
        ///
        public static string DialogRectangle = "DialogRectangle";

        ///
        /// <summary>
        /// The registry key name for column width
        /// </summary>
        ///
        public static string ColumnWidths = "ColumnWidths";
    }
}
