// Stand-in for the CAD system's converter from a drawing to a render scene (.spd), which the host ships
// beside itself (a renderer's input format, not rebuilt): Dwg2Spd.exe <drawing> <output.spd> writes the
// scene as a plain text header ("SPD 1 <drawing name>") followed by the drawing's records. It fails
// (exit code 1, no output) when the drawing can't be read.
using System;
using System.IO;
using System.Linq;

namespace Dwg2Spd
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: Dwg2Spd.exe <drawing> <output.spd>");
                return 2;
            }
            try
            {
                string[] records = File.ReadAllLines(args[0]).Where(l => l.Trim().Length > 0 && !l.TrimStart().StartsWith(";")).ToArray();
                File.WriteAllLines(args[1], new[] { "SPD 1 " + Path.GetFileName(args[0].Replace('\\', '/')) }.Concat(records));
                return 0;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
            {
                Console.Error.WriteLine("Dwg2Spd: " + ex.Message);
                return 1;
            }
        }
    }
}
