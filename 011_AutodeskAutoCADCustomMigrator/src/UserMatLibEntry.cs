namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// Represents a material library entry in a profile.
    /// </summary>
    public class UserMatLibEntry
    {
        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        /// <value>The path.</value>
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }
    }
}
