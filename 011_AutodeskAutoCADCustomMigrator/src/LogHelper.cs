namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// Provides utilities to log strings to the xml log file.
    /// </summary>
    public class LogHelper
    {
        /// <summary>
        /// Gets the logger.
        /// </summary>
        /// <value>The logger.</value>
        public IXmlLog Logger { get; private set; }

        /// <summary>
        /// Initializes a new instance of the LogHelper class.
        /// </summary>
        /// <param name="logger">The logger.</param>
        public LogHelper(IXmlLog logger)
        {
            this.Logger = logger;
        }

        /// <summary>
        /// Logs the usage of this tool.
        /// </summary>
        /// <param name="flagValue">The flag value.</param>
        public void LogUsage(string flagValue)
        {
            this.Logger.LogXMLElement(LogOperation.Flag, LogCategory.Usage, flagValue);
        }

        /// <summary>
        /// Logs the general info.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="args">The args.</param>
        public void LogGeneralInfo(string message, params object[] args)
        {
            this.Logger.LogXMLElement(LogOperation.Message, LogCategory.GeneralInfo, this.FormatString(message, args));
        }

        /// <summary>
        /// Logs the message.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="args">The args.</param>
        public void LogMessage(string message, params object[] args)
        {
            this.Logger.LogXMLElement(LogOperation.Message, LogCategory.DetailInfo, this.FormatString(message, args));
        }

        /// <summary>
        /// Logs the error.
        /// </summary>
        /// <param name="error">The error.</param>
        /// <param name="args">The args.</param>
        public void LogError(string error, params object[] args)
        {
            this.Logger.LogXMLElement(LogOperation.File, LogCategory.Error, this.FormatString(error, args));
        }

        /// <summary>
        /// Formats the string.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="args">The args.</param>
        /// <returns></returns>
        protected virtual string FormatString(string message, object[] args)
        {
            return string.Format(message, args);
        }

        /// <summary>
        /// Logs the start section.
        /// </summary>
        /// <param name="section">The section.</param>
        public void LogStartSection(LogSection section)
        {
            this.Logger.LogXMLStartSection(section);
        }

        /// <summary>
        /// Logs the end section.
        /// </summary>
        public void LogEndSection()
        {
            this.Logger.LogXMLEndSection();
        }
    }
}
