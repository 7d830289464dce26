using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.RasterDesign.Utilities;
using System.Reflection;using System;
[assembly: AssemblyVersion("25.1.0.0")]
[assembly: AssemblyTitle("Raster Design Managed API Wrapper")]
[assembly: AssemblyDescription("Raster Design Managed API Wrapper")]
[assembly: AssemblyCompany("")]
[assembly: AssemblyProduct("")]
[assembly: AssemblyCopyright("")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]
/// <summary>
/// Loading and unloading run through MgdApiArx. Nothing here calls it otherwise (on the CAD system a
/// native loader would), so the host's start reaches MgdApiArx through these members.
/// </summary>
public class MgdApiExtensionApplication : Autodesk.AutoCAD.Runtime.IExtensionApplication
{
    virtual public void Initialize()
    {
        Autodesk.RasterDesign.ApplicationServices.MgdApiArx.Initialize();
    }

    virtual public void Terminate()
    {
        Autodesk.RasterDesign.ApplicationServices.MgdApiArx.Terminate();
    }
}
