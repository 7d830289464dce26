using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.GraphicsInterface;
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
/// Both members are empty, so loading and unloading run through MgdApiArx instead.
/// </summary>
public class MgdApiExtensionApplication : Autodesk.AutoCAD.Runtime.IExtensionApplication
{
    virtual public void Initialize()
    {
    }

    virtual public void Terminate()
    {
    }
}
