/*
 * Builds the agent's help text from localized resources, splicing in the mode and option switch
 * names, and shows it in a message box. The switch constants exist only to fill placeholders in
 * those resource strings.
 */
using System.Text;
using System.Windows.Forms;

namespace PerfMonAgent.Command
{
    class Usage : ICommand
    {
        /// <summary>
        /// Changing a switch name here changes only the displayed help, not how arguments are
        /// parsed.
        /// </summary>
        private const string modeStart = "/start";
        private const string modeMonitor = "/monitor";
        private const string modeStop = "/stop";
        private const string modeUpgrade = "/upgrade";

        private const string optionUserid = "/userid";
        private const string optionPid = "/pid";
        private const string optionConfig = "/config";
        private const string optionVernum = "/vernum";
        private const string optionFile = "/file";
        private const string optionDonotsend = "/donotsend";
        private const string optionTrace = "/trace";
        private const string optionQM = "/?";

        /// <summary>
        /// args is ignored; the text is the same for any input.
        /// </summary>
        public int Invoke(System.Collections.Generic.Dictionary<int, object> args)
        {
            StringBuilder usage = new StringBuilder();
            usage.AppendLine(PerfMonAgent.LocalResources.Usage);
            usage.AppendLine("PerfMonAgent <MODE> [ /userid=<userid>  /pid=<pid>  /config=<file> ");
            usage.AppendLine("                                               /vernum=<vernum> ");
            usage.AppendLine("                                               /donotsend  /file=<filename>  /trace ] ");
            usage.AppendLine("");
            usage.AppendLine(LocalResources.ToolDescription);
            usage.AppendLine("");
            usage.AppendLine(LocalResources.Modes);
            // Each resource is a format string whose placeholders are filled in order, e.g.
            // UsageMonitor receives /monitor then /start.
            usage.AppendLine(string.Format(LocalResources.UsageStart, modeStart));
            usage.AppendLine(string.Format(LocalResources.UsageMonitor, modeMonitor, modeStart));
            usage.AppendLine(string.Format(LocalResources.UsageStop, modeStop));
            usage.AppendLine(string.Format(LocalResources.UsageUpgrade, modeUpgrade));

            usage.AppendLine("");
            usage.AppendLine(LocalResources.Options);
            // Arguments after the option name give the modes it applies to, such as /pid with both
            // /start and /stop.
            usage.AppendLine(string.Format(LocalResources.UsageUserid, optionUserid, modeStart));
            usage.AppendLine(string.Format(LocalResources.UsagePid, optionPid, modeStart, modeStop));
            usage.AppendLine(string.Format(LocalResources.UsageConfig, optionConfig, modeMonitor));
            usage.AppendLine(string.Format(LocalResources.UsageVernum, optionVernum, modeStart));
            usage.AppendLine(string.Format(LocalResources.UsageFile, optionFile, modeStart));
            usage.AppendLine(string.Format(LocalResources.UsageDonotsend, optionDonotsend, modeStart));
            usage.AppendLine(string.Format(LocalResources.UsageTrace, optionTrace));

            usage.AppendLine("");
            usage.AppendLine(string.Format(LocalResources.UsageQuestionMark, optionQM));

            // MessageBox.Show is modal, so Invoke returns only after the dialog is dismissed; the
            // result is always 0, matching ReturnCode.kOk.
            MessageBox.Show(usage.ToString(), "PerfMonAgent");
            return 0;
        }
    }
}
