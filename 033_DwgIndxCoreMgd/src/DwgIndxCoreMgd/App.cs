using Autodesk.AutoCAD.DwgIndx;
using Autodesk.AutoCAD.Runtime;
using Connect.Extraction.Extractors.AutoCADExtractor;
using System;

namespace DwgIndxCoreMgd
{
    /// <summary>
    /// Runs once when the add-in loads; it sets the host service the indexer uses and then loads a
    /// companion app that supplies further symbols.
    /// </summary>
    public class App : IExtensionApplication
    {
        public void Initialize()
        {
            ACADIndexer.m_hostService = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current;

            // A failed load is swallowed, so initialization never throws even when the companion
            // app is absent.
            try
            {
                string appName = "ISM";

                // Necessary to load this app so that the symbols are available.
                // We chose not to link to some things in order to keep the
                // DwgIndxCoreMgd image size small.
                SystemObjects.DynamicLinker.LoadApp(appName, false, false);
            }
            catch (System.Exception)
            {
            }
        }

        public void Terminate()
        {

        }
    }
}
