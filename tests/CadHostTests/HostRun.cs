using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace CadHostTests
{
    /// <summary>
    /// Runs the CadHost runner for the CAD plug-in tests (each of those test projects compiles this file):
    /// while the host runs, each window that newly shows gets the next user action from the host's message loop.
    /// </summary>
    static class HostRun
    {
        /// <summary>
        /// Runs the host with the arguments and the input (with --save to a temporary file when save is set).
        /// Returns the exit code, what the host wrote, the saved drawing (null without save) and how many
        /// user actions no window took.
        /// </summary>
        public static (int code, string output, string drawing, int unused) Run(string[] args, string input, bool save, params Action<Form>[] users)
        {
            var queue = new Queue<Action<Form>>(users);
            var seen = new HashSet<Form>();
            EventHandler idle = (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                    if (f.Visible && seen.Add(f) && queue.Count > 0)
                        queue.Dequeue()(f);
            };
            string saved = save ? Path.GetTempFileName() : null;
            Application.Idle += idle;
            try
            {
                var output = new StringWriter();
                int code = CadHost.Runner.Run((save ? new[] { "--save", saved } : new string[0]).Concat(args).ToArray(), new StringReader(input), output);
                return (code, output.ToString(), save ? File.ReadAllText(saved) : null, queue.Count);
            }
            finally
            {
                Application.Idle -= idle;
                if (save)
                    File.Delete(saved);
            }
        }
    }
}
