/*
 * Extension application hook: startup does nothing, and shutdown terminates the shared Extractor.
 */
using AcadIndexDataExtractor;
using Autodesk.AutoCAD.Runtime;
using Connect.Extraction.Extractors.AutoCADExtractor;

public class App : IExtensionApplication
{
    public virtual void Initialize()
    {
    }
    public virtual void Terminate()
    {
        Extractor.Terminate();
    }
}
