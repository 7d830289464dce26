using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using System;

namespace Autodesk.AutoCAD.ExportLayout
{
	internal sealed class GiViewport : Autodesk.AutoCAD.GraphicsInterface.Viewport
	{
		private ViewportDataCache _viewportCache;
		private GiViewportGeometry _giViewportGeom;
		public GiViewport(ViewportDataCache vpcache)
		{
			_viewportCache = vpcache;
		}
		//Summary:
		//    Returns an integer value for the AutoCAD window ID associated with this Viewport. Since you are
		//    guaranteed that a given Viewport exists in only a single window at any one time, this method provides
		//    an essential function that allows developers using external renderers to understand precisely which
		//    window the Viewport is being displayed in.
		//
		//Remarks:
		//    The Viewport property is used by SubEntityTraits, RawGeometry classes and ViewportDraw, that all have to work
		//    in AutoCAD as well as in the preview window.
		public override int AcadWindowId
		{
			get
			{
				return _viewportCache.WindowNumber;
			}
		}

		//Summary:
		//   Camera Location of the Viewport. CameraLocation is the point from which the
		//  scene is viewed. This must be synchronized with the GSView camera location.
		public override Point3d CameraLocation
		{
			get
			{
				// The camera sits one ViewDirection away from the target; a unit ViewDirection
				// puts the camera at distance 1, for example a target of (5,5,0) with a direction
				// of (0,0,1) gives (5,5,1).
				return _viewportCache.ViewTarget + _viewportCache.ViewDirection;
			}

		}

		//Summary:
		//   Camera Target. This is the Target point for the camera and must be synchronized
		//   with the GSView camera target.
		public override Point3d CameraTarget
		{
			get
			{
				return _viewportCache.ViewTarget;
			}
		}

		//Summary:
		//    camera up vector in world coordinates. This must be synchronized with the
		//    GSView camera up vector. Camera up vector is normalized.
		public override Vector3d CameraUpVector
		{
			get
			{
				Vector3d up = new Vector3d(0, 1, 0);
				// The eye-space Y axis mapped into world space gives the up vector; with
				// TwistAngle 0 and a top view this is (0,1,0).
				up = up.TransformBy(EyeToWorldTransform);
				up = up.GetNormal();
				return up;
			}
		}

		//Summary:
		//   Reads the current viewport corners in device coordinates from the acads low
		//   level graphics context.
		public override Extents2d DeviceContextViewportCorners
		{
			get
			{
				// Returns empty extents because no device context is involved during export.
				return new Extents2d(0.0, 0.0, 0.0, 0.0);
			}
		}

		//Summary:
		//    Transformation from eye coordinates to model coordinates. Here model coordinates
		//    refers to the entity's local coordinate system as defined by the entity's
		//    position in world space for Drawable entities.
		public override Matrix3d EyeToModelTransform
		{
			get
			{
				// Eye to world, then world to model, using the matrices of the current
				// ViewportGeometry; it must be assigned before this is read.
				return (ViewportGeometry.WorldToModelTransform * EyeToWorldTransform);
			}
		}

		//Summary:
		//    Transformation from eye coordinates to world coordinates.
		public override Matrix3d EyeToWorldTransform
		{
			get
			{
				// Derived by inverting WorldToEyeTransform, so both directions always describe the
				// same camera.
				return WorldToEyeTransform.Inverse();
			}
		}

		//Summary:
		//   Returns the current setting of the Front and Back clip planes.
		public override FrontAndBackClipping FrontAndBackClipping
		{
			get
			{
				return new FrontAndBackClipping(_viewportCache.FrontClipOn, _viewportCache.BackClipOn, _viewportCache.FrontClipDistance, _viewportCache.BackClipDistance);
			}
		}

		//Summary:
		//   Returns whether this Viewport is in perspective mode.
		public override bool IsPerspective
		{
			get
			{
				return _viewportCache.PerspectiveOn;
			}
		}

		//Summary:
		//    Returns the current linetype generation criteria.
		public override double LinetypeGenerationCriteria
		{
			get
			{
				return 0.0;
			}
		}

		//Summary:
		//   Returns the current linetype scale factor for this Viewport
		public override double LinetypeScaleMultiplier
		{
			get
			{
				return 1.0;
			}
		}

		//Summary:
		//    Returns the matrix that transforms from model coordinates to Eye Coordinates.
		public override Matrix3d ModelToEyeTransform
		{
			get
			{
				return (WorldToEyeTransform * ViewportGeometry.ModelToWorldTransform);
			}
		}

		//Summary:
		//   vector from CameraTarget to CameraLocation. This vector is normalized.
		public override Vector3d ViewDirection
		{
			get
			{
				return _viewportCache.ViewDirection;
			}
		}

		//Summary:
		//    Returns the Viewport ID.
		public override nint ViewportId
		{
			get
			{
				// A fixed id: every GiViewport reports the same value.
				return 2;
			}
		}

		//Summary:
		//   Transformation from world coordinates to camera space.
		public override Matrix3d WorldToEyeTransform
		{
			get
			{
				Matrix3d worldToPlane = Matrix3d.WorldToPlane(new Plane(_viewportCache.ViewTarget, _viewportCache.ViewDirection));
				// The twist is applied about the eye-space Z axis after projecting onto the plane
				// through the target that is normal to the view direction.
				worldToPlane = (Matrix3d.Rotation(_viewportCache.TwistAngle, new Vector3d(0.0, 0.0, 1.0), new Point3d(0.0, 0.0, 0.0)) * worldToPlane);
				return worldToPlane;

			}
		}

		//Summary:
		//    Perform inverse perspective mapping on given eye space point.
		public override Point3d DoInversePerspective(Point3d value)
		{
			// Perspective mapping is not supported and throws even when IsPerspective is true.
			throw new NotSupportedException();
		}

		//Summary:
		//    Perform perspective mapping on given eye space point.
		public override Point3d DoPerspective(Point3d value)
		{
			throw new NotSupportedException();
		}

		//Summary:
		//    Returns the number of pixels in a ’unit’ square in world coordinates.
		public override Point2d GetNumPixelsInUnitSquare(Point3d givenWorldPoint)
		{
			// Pixels per unit are CustomScale times 300, the same on both axes; a scale of 0.5
			// gives 150 by 150.
			double value = _viewportCache.CustomScale * 300.0;
			return new Point2d(value, value);
		}

		//Summary:
		//   Returns true if the given layer is visible. Always returns true.
		public override bool LayerVisible(ObjectId idLayer)
		{
			// Every layer is reported visible, so no geometry is dropped on layer grounds.
			return true;
		}

		public GiViewportGeometry ViewportGeometry
		{
			set
			{
				_giViewportGeom = value;
			}
			get
			{
				return _giViewportGeom;
			}
		}

		public bool IsViewportTableRecord
		{
			get
			{
				return _viewportCache.IsViewportTableRecord;
			}
		}

		public ObjectId ObjectId
		{
			get
			{
				return _viewportCache.SourceDbViewportId;
			}
		}
	}
}
