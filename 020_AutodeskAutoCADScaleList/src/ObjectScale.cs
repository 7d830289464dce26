/*
 * CCursor saves Cursor.Current, installs the given cursor, and puts the saved one back on Dispose,
 * so it belongs in a using block around long work. CWaitCursor presets it to the wait cursor.
 */
using System;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;
using System.Windows.Forms;  //for cursors

namespace Autodesk.AutoCAD.ScaleList
{
    //for mouse wait CCursors
	class CCursor:IDisposable
	{
		private Cursor saved;
		public CCursor(Cursor newCursor)
		{
			saved=Cursor.Current;
			Cursor.Current=newCursor;
		}
		public void Dispose()
		{
			Cursor.Current=saved;
		}
	}
	class CWaitCursor : CCursor
	{
		public CWaitCursor() : base(Cursors.WaitCursor) {}
	}
    
}
