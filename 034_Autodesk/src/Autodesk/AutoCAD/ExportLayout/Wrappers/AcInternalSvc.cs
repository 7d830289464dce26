using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    public sealed class AcInternalSvc
    {
        /// <summary>
        /// The viewport number is passed to the native call unchanged, and its result is not
        /// checked.
        /// </summary>
        public static void SetCurrentViewport(int vpNumber)
        {
            Module1.acedSetCurrentVPort(vpNumber);
        }

        public static void SwitchToModelSpace()
        {
            // Any status other than eOk is turned into a managed exception.
            Acad.ErrorStatus num = Module1.acedMspaceModelDoc();
            if (num != Acad.ErrorStatus.eOk)
            {
                Interop.ThrowExceptionForErrorStatus((int)num);
            }
        }
    }
}
