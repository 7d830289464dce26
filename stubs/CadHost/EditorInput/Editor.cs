// Stand-in for the CAD system: the command line of a document. Messages go to the host's output
// (standard output when run from the command line); answers to prompts come from its input (standard
// input), one a line - the prompt members are added as the plug-ins call them.
using System.IO;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class Editor
    {
        private readonly TextReader input;
        private readonly TextWriter output;

        internal Editor(TextReader input, TextWriter output)
        {
            this.input = input;
            this.output = output;
        }

        public void WriteMessage(string message, params object[] parameter)
        {
            output.Write(parameter == null || parameter.Length == 0 ? message : string.Format(message, parameter));
            output.Flush();
        }
    }
}
