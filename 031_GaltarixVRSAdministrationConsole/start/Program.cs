using System;
using System.Windows.Forms;

namespace Galtarix.VRS.Administration.Console
{
    /// <summary>
    /// Starts the administration console from its command line. The options are read from
    /// index 1 on, as AppStartupOptions expects, so the program's own path goes first.
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            Application.EnableVisualStyles();
            Tools.Utilities.SetVrsLanguage();
            string[] parameters = new string[args.Length + 1];
            parameters[0] = Application.ExecutablePath;
            args.CopyTo(parameters, 1);
            return VACInvoker.GetInstance().Run(new AppStartupOptions(parameters));
        }
    }
}
