/*
 * Lets the host load this module: Initialize runs Module1.InitializeApplication when the extension
 * loads, and Terminate runs Module1.UninitializeApplication when it unloads.
 */
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ExportLayout
{
    public class ExportLayoutManagedCppApplication : IExtensionApplication
    {
        public virtual void Initialize()
        {
            Module1.InitializeApplication();
        }

        public virtual void Terminate()
        {
            Module1.UninitializeApplication();
        }
    }
}
