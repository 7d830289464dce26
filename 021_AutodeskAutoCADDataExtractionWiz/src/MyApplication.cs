/*
 * Hooks extraction commands into AutoCAD's right-click menu for Table objects. Initialize
 * registers one static AcDxTableMenu for the Table class, and Terminate removes that same
 * instance.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Geometry;
using AcDb = Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// Represents the entry point for the application within the Autodesk AutoCAD.
    /// </summary>
    public class MyApplication : IExtensionApplication
    {
		private static AcDxTableMenu m_menu;
        #region IExtensionApplication Members

        public void Terminate()
        {
			AcApp.RemoveObjectContextMenuExtension(AcDb.Table.GetClass(typeof(AcDb.Table)), m_menu);
		}

        public void Initialize()
        {
			// The null check keeps a repeated Initialize from registering a second menu.
			if (m_menu == null)
			{
				m_menu = new AcDxTableMenu();
				AcApp.AddObjectContextMenuExtension(AcDb.Table.GetClass(typeof(AcDb.Table)), m_menu);
			}
        }

        #endregion
    }
}
