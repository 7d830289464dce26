/*
 * Holds scale-list state as public fields with no behaviour of its own. Each list starts empty, so
 * callers can add to it without a null check.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;
using System.Runtime.CompilerServices;
using System.Windows.Forms;


namespace Autodesk.AutoCAD.ScaleList
{
    public class ScaleListData
    {
	    public List<string>		mOldScaleStrList = new List<string>();
	    public List<string>		mScaleStrList = new List<string>();
	    public List<double>		mScaleNumList = new List<double>();
	    public List<double> 		mScaleDenomList = new List<double>();
 	    /// <summary>
 	    /// This is a separate field, and nothing in this class keeps it equal to the Count of any
 	    /// list.
 	    /// </summary>
 	    public int 				scaleCount;
	    public string 			unitScaleName;

    }
}
