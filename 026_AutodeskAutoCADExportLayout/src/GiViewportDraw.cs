using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using System;

namespace Autodesk.AutoCAD.ExportLayout
{
	internal sealed class GiViewportDraw : Autodesk.AutoCAD.GraphicsInterface.ViewportDraw
	{
		private GiWorldDraw _worldDraw;
		private GiViewportGeometry _viewportGeometry;
		private GiViewport _giViewport;
		public GiViewportDraw(GiWorldDraw wd)
		{
			// The viewport and the geometry refer to each other, so the geometry is created after
			// the viewport and then assigned back to it at 885.
			_worldDraw = wd;
			_giViewport = new GiViewport(wd.ViewportCache);
			_viewportGeometry = new GiViewportGeometry(this, wd.GiWorldGeometry, _giViewport);
			// Must be set before any transform is read; EyeToModelTransform and
			// ModelToEyeTransform dereference ViewportGeometry.
			_giViewport.ViewportGeometry = (_viewportGeometry);
		}
		//Summary:
		//    Returns the Context for this traits object. The Context object provides a means
		//    to do application specific draw actions, and to draw entities.
		public override Autodesk.AutoCAD.GraphicsInterface.Context Context
		{
			get
			{
				return _worldDraw.Context;
			}
		}

		//Summary:
		//   Returns true if AutoCAD is in a dragging mode. Always false here.
		public override bool IsDragging
		{
			get
			{
				return false;
			}
		}

		//Summary:
		//    Returns the current isoline setting for rendering NURBS entities (if applicable).
		//
		//Remarks:
		//    NumberOfIsolines property returns the number of ’U’ isolines to be used to
		//    render a NURBS entity, that is used during REGEN operation. The returned integer
		//    value is the number the user has set in the isolines variable.
		public override int NumberOfIsolines 
		{
			get
			{
				return _worldDraw.NumberOfIsolines;
			}
		}
		//Summary:
		//    Returns the Geometry object that is already positioned in the world viewing
		//    space and can be used without setting up the transformation of your rendering
		//    geometry manually.
		public override Autodesk.AutoCAD.GraphicsInterface.Geometry RawGeometry 
		{
			get
			{
				return _viewportGeometry;
			}
		}
		//Summary:
		//    Returns true if regeneration is to abort.
		//
		//Remarks:
		//    RegenAbort returns true if you want the current regen operation to abort.
		public override bool RegenAbort 
		{
			get
			{
				return false;
			}
		}
		//Summary:
		//    Returns whether a regeneration is in progress.
		//
		//Remarks:
		//    RegenType returns the type of regeneration operation in progress (if any).
		public override RegenType RegenType 
		{
			get
			{
				return _worldDraw.RegenType;
			}
		}
		//Summary:
		//    Returns the SubEntityTraits for working with subentities of the object currently
		//    being drawn in a particular Viewport.
		public override Autodesk.AutoCAD.GraphicsInterface.SubEntityTraits SubEntityTraits 
		{
			get
			{
				// Shares the world draw's traits, so traits set through either draw object feed
				// the same recorded ingredients.
				return _worldDraw.SubEntityTraits;
			}
		}

		//Summary:
		//   Converts world distances to screen deviations (units). Usually, Deviation method
		//   is used to determine subdivisions for curves and surfaces (edges and faces).
		//   These tolerances are sometimes referred as chord tolerances. In other words,
		//   deviation measures an estimate of maximum distance (in world units) between
		//   an ellipse and a polygon (or curve and its approximation that use line-segments).
		public override double Deviation(DeviationType devType, Point3d pointOnCurve)
		{
			return _worldDraw.Deviation(devType, pointOnCurve);
		}

		//Summary:
		//    Returns the ViewportGeometry object.
		//
		//Remarks:
		//    The Geometry property offers an alternative to the RawGeometry property for
		//    ease of use in managed applications.
		public override ViewportGeometry Geometry 
		{
			get
			{
				return _viewportGeometry;
			}
		}

		//Summary:
		//    Returns the sequence number that represents the draw order position of the
		//    entity in its group - draw order index. Always 0 here.
		public override int SequenceNumber 
		{
			get
			{
				return 0;
			}
		}

		public override Autodesk.AutoCAD.GraphicsInterface.Viewport Viewport
		{
			get
			{
				return _giViewport;
			}
		}

		//Summary:
		//    Returns the Viewport model space ID for a paperspace or non-model space viewport.
		public override ObjectId ViewportObjectId 
		{
			get
			{
				// A viewport table record (or no viewport) reports a null id; only other viewports
				// report the source viewport id.
				if (_giViewport == null || _giViewport.IsViewportTableRecord)
				{
					return ObjectId.Null;
				}
				return _giViewport.ObjectId;
			}
		}

		//Summary:
		//    Returns whether the given id is a valid PersistentObjectId. Always true here.
		public override bool IsValidId(nint id)
		{
			// Every id is accepted as valid without being checked.
			return true;
		}

		public GiWorldDraw WorldDraw
		{
			get
			{
				return _worldDraw;
			}
		}
	}
}
