// Stand-in for the CAD system: its debugging check, which reports a failed condition and hands it back.
namespace Autodesk.AutoCAD.Internal
{
    public static class DebugUtil
    {
        public static bool Verify(bool condition)
        {
            return Verify(condition, "Verify failed");
        }

        public static bool Verify(bool condition, string message)
        {
            if (!condition)
                System.Diagnostics.Trace.WriteLine("CadHost: " + message);
            return condition;
        }
    }
}
