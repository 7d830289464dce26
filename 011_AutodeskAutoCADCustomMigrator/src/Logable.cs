namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// Represents an operation that can be logged.
    /// </summary>
    public class Logable
    {
        /// <summary>
        /// Gets or sets the log helper.
        /// </summary>
        /// <value>The log helper.</value>
        protected LogHelper LogHelper { get; set; }

        /// <summary>
        /// Initializes a new instance of the Logable class.
        /// </summary>
        /// <param name="logger">The logger.</param>
        public Logable(IXmlLog logger)
        {
            this.LogHelper = new LogHelper(logger);
        }

        /// <summary>
        /// Initializes a new instance of the Logable class.
        /// </summary>
        /// <param name="logHelper">The log helper.</param>
        public Logable(LogHelper logHelper)
        {
            this.LogHelper = logHelper;
        }

        /// <summary>
        /// Gets the logger.
        /// </summary>
        /// <value>The logger.</value>
        protected IXmlLog Logger
        {
            get
            {
                return this.LogHelper.Logger;
            }
        }
    }
}
