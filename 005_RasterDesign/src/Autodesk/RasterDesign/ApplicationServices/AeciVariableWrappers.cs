/*
 * Name-keyed providers for the ribbon data table. Each class lists its variable names in a static
 * array that valueNames returns, and AeciRibbonDataDictionary registers every listed name against
 * that provider. getValue dispatches on the name through an ordered chain of string Equals checks
 * and returns null for any name it does not match. MgVariables also handles writes, casting the
 * boxed value to the type each of its setters takes.
 */
namespace Autodesk.RasterDesign.ApplicationServices
{
	public partial class RSnapVariables : AeciIVariableWapper
	{
		/// <summary>
		/// These fields are public, static and not readonly. The array below copies their values at
		/// type initialization, so reassigning a field later changes what getValue compares against
		/// but not the names already registered in the data table.
		/// </summary>
		public static string VAR_CENTER_SNAP = "CenterSnap";
		public static string VAR_CORNER_SNAP = "CornerSnap";
		public static string VAR_EDGE_SNAP = "EdgeSnap";
		public static string VAR_END_SNAP = "EndSnap";
		public static string VAR_INTERSECTION_SNAP = "IntersectionSnap";
		public static string VAR_WINDOW_SIZE = "SnapWindowSize";
		public static string VAR_SNAP_ON = "UseRSnap";
		public static string VAR_SHOW_SNAP_APERTURE = "ShowAperture";
		public static string VAR_OVERRIDE_SNAP = "OverrideSnap";
		public static string VAR_OVERRIDE_ORTHO = "OverrideOrtho";
		public static string VAR_OVERRIDE_POLAR_TRACKING = "OverridePolarTracking";
		/// <summary>
		/// This order is the registration order. Every name here also needs a branch in getValue,
		/// because the data table routes the name to this provider and would otherwise get null
		/// back.
		/// </summary>
		public static string[] RSNAP_VARIABLE_NAMES = new string[]
		{
			VAR_CENTER_SNAP,
			VAR_CORNER_SNAP,
			VAR_EDGE_SNAP,
			VAR_END_SNAP,
			VAR_INTERSECTION_SNAP,
			VAR_WINDOW_SIZE,
			VAR_SNAP_ON,
			VAR_SHOW_SNAP_APERTURE,
			VAR_OVERRIDE_SNAP,
			VAR_OVERRIDE_ORTHO,
			VAR_OVERRIDE_POLAR_TRACKING
		};

		/// <summary>
		/// Returns the shared static array itself, so a caller that writes into it changes the
		/// names every later call sees.
		/// </summary>
		public virtual string[] valueNames()
		{
			return RSNAP_VARIABLE_NAMES;
		}

		/// <summary>
		/// Equals here is ordinal and case-sensitive, so "centersnap" returns null. A null
		/// valueName throws NullReferenceException before any comparison is made.
		/// </summary>
		public virtual object getValue(string valueName)
		{
			if (valueName.Equals(VAR_CENTER_SNAP))
				return centerSnap();
			if (valueName.Equals(VAR_CORNER_SNAP))
				return cornerSnap();
			if (valueName.Equals(VAR_EDGE_SNAP))
				return edgeSnap();
			if (valueName.Equals(VAR_END_SNAP))
				return endSnap();
			if (valueName.Equals(VAR_INTERSECTION_SNAP))
				return intersectionSnap();
			if (valueName.Equals(VAR_WINDOW_SIZE))
				return windowSize();
			if (valueName.Equals(VAR_SNAP_ON))
				return snapOn();
			if (valueName.Equals(VAR_SHOW_SNAP_APERTURE))
				return showRSnapAperture();
			if (valueName.Equals(VAR_OVERRIDE_SNAP))
				return overrideSnap();
			if (valueName.Equals(VAR_OVERRIDE_ORTHO))
				return overrideOrtho();
			if (valueName.Equals(VAR_OVERRIDE_POLAR_TRACKING))
				return overridePolarTracking();
			return null;
		}
	}

	public partial class IbVariables : AeciIVariableWapper
	{
		public static string VAR_RUB_WIDTH = "RubWidth";
		public static string VAR_SHIFT_LEFT_CLICK_SELECT = "ShiftLeftClickSelectMode";
		public static string VAR_DETACH_MODE = "ImageDetachMode";
		public static string[] IB_VARIABLE_NAMES = new string[]
		{
			VAR_RUB_WIDTH,
			VAR_SHIFT_LEFT_CLICK_SELECT,
			VAR_DETACH_MODE
		};

		public virtual string[] valueNames()
		{
			return IB_VARIABLE_NAMES;
		}

		public virtual object getValue(string valueName)
		{
			// Same pattern as RSnapVariables: the first match wins, and any other name returns
			// null.
			if (valueName.Equals(VAR_RUB_WIDTH))
				return rubWidth();
			if (valueName.Equals(VAR_SHIFT_LEFT_CLICK_SELECT))
				return shiftLeftClickSelectMode();
			if (valueName.Equals(VAR_DETACH_MODE))
				return imageDetachMode();
			return null;
		}
	}

	public partial class RemVariables : AeciIVariableWapper
	{
		public static string VAR_HILITE_COLOR = "HiliteColor";
		public static string[] REM_VARIABLE_NAMES = new string[] { VAR_HILITE_COLOR };

		public virtual string[] valueNames()
		{
			return REM_VARIABLE_NAMES;
		}

		public virtual object getValue(string valueName)
		{
			if (valueName.Equals(VAR_HILITE_COLOR))
				return hiliteColor();
			return null;
		}
	}

	public partial class SkVariables : AeciIVariableWapper
	{
		public static string VAR_MAX_JUMP_LENGTH = "MaxJumpLength";
		/// <summary>
		/// The stored name is StopAtInt, distinct from VtVariables' StopAtVectorInt, so both fit in
		/// the shared table without a duplicate key.
		/// </summary>
		public static string VAR_RASTER_STOP_AT_INTERACTION = "StopAtInt";
		public static string VAR_MAX_DASH_LENGTH = "MaxDashLength";
		public static string VAR_MAX_BLANK_LENGTH = "MaxBlankLength";
		public static string[] SK_VARIABLE_NAMES = new string[]
		{
			VAR_MAX_JUMP_LENGTH,
			VAR_RASTER_STOP_AT_INTERACTION,
			VAR_MAX_DASH_LENGTH,
			VAR_MAX_BLANK_LENGTH
		};

		public virtual string[] valueNames()
		{
			return SK_VARIABLE_NAMES;
		}

		public virtual object getValue(string valueName)
		{
			if (valueName.Equals(VAR_MAX_JUMP_LENGTH))
				return maxJumpLength();
			if (valueName.Equals(VAR_RASTER_STOP_AT_INTERACTION))
				return stopAtInt();
			if (valueName.Equals(VAR_MAX_DASH_LENGTH))
				return maxDashLength();
			if (valueName.Equals(VAR_MAX_BLANK_LENGTH))
				return maxBlankLength();
			return null;
		}
	}

	public partial class VtVariables : AeciIVariableWapper
	{
		public static string VAR_REMOVE_MODE = "RemovalMode";
		public static string VAR_PAN_TO_DECISION_POINT = "PanToDecisionPt";
		public static string VAR_AUTO_CLOSE_LOOPS = "AutoCloseLoops";
		public static string VAR_CLOSE_LOOP_TOLERACE = "ClosedLoopsTol";
		public static string VAR_VECTOR_STOP_AT_INTERACTION = "StopAtVectorInt";
		public static string[] VT_VARIABLE_NAMES = new string[]
		{
			VAR_REMOVE_MODE,
			VAR_PAN_TO_DECISION_POINT,
			VAR_AUTO_CLOSE_LOOPS,
			VAR_CLOSE_LOOP_TOLERACE,
			VAR_VECTOR_STOP_AT_INTERACTION
		};

		public virtual string[] valueNames()
		{
			return VT_VARIABLE_NAMES;
		}

		public virtual object getValue(string valueName)
		{
			if (valueName.Equals(VAR_REMOVE_MODE))
				return removalMode();
			if (valueName.Equals(VAR_PAN_TO_DECISION_POINT))
				return panToDecisionPt();
			if (valueName.Equals(VAR_AUTO_CLOSE_LOOPS))
				return autoCloseLoops();
			if (valueName.Equals(VAR_CLOSE_LOOP_TOLERACE))
				return closedLoopsTol();
			if (valueName.Equals(VAR_VECTOR_STOP_AT_INTERACTION))
				return stopAtVectorInt();
			return null;
		}
	}

	public partial class MgVariables : AeciIVariableWapper
	{
		public static string VAR_DELETE_VECTOR_OPTION = "DeleteVectorOption";
		public static string VAR_DISPLAY_DELETE_VECTOR_PROMPT = "DisplayDeleteVectorPrompt";
		public static string VAR_EXPAND_IMAGE_ON_VECTOR_IMAGE = "ExpandImageOnVectorMerge";
		public static string VAR_RESPECT_DISPLAY_ORDER = "RespectDisplayOrder";
		public static string VAR_CREATE_NEW_IMAGE_ON_VECTOR_IMAGE = "CreateNewRasterOnVectorMerge";
		/// <summary>
		/// Five names. AeciRibbonDataDictionary maps each of them to this instance, so a write to
		/// any of them reaches setValue below.
		/// </summary>
		public static string[] MG_VARIABLE_NAMES = new string[]
		{
			VAR_DELETE_VECTOR_OPTION,
			VAR_DISPLAY_DELETE_VECTOR_PROMPT,
			VAR_EXPAND_IMAGE_ON_VECTOR_IMAGE,
			VAR_RESPECT_DISPLAY_ORDER,
			VAR_CREATE_NEW_IMAGE_ON_VECTOR_IMAGE
		};

		public virtual string[] valueNames()
		{
			return MG_VARIABLE_NAMES;
		}

		public virtual object getValue(string valueName)
		{
			if (valueName.Equals(VAR_DELETE_VECTOR_OPTION))
				return deleteVectorOption();
			if (valueName.Equals(VAR_DISPLAY_DELETE_VECTOR_PROMPT))
				return displayDeleteVectorPrompt();
			if (valueName.Equals(VAR_EXPAND_IMAGE_ON_VECTOR_IMAGE))
				return expandImageOnVectorMerge();
			if (valueName.Equals(VAR_RESPECT_DISPLAY_ORDER))
				return respectDisplayOrder();
			if (valueName.Equals(VAR_CREATE_NEW_IMAGE_ON_VECTOR_IMAGE))
				return createNewRasterOnVectorMerge();
			return null;
		}

		/// <summary>
		/// As in getValue, an unknown name is ignored, but here nothing is returned. The cast must
		/// match the boxed type: unboxing a boxed int with (bool) throws InvalidCastException, so
		/// callers pass true or false for the four flag variables.
		/// </summary>
		public virtual void setValue(string valueName, object value)
		{
			if (valueName.Equals(VAR_DELETE_VECTOR_OPTION))
				setDeleteVectorOption((VectorOptions)value);
			else if (valueName.Equals(VAR_DISPLAY_DELETE_VECTOR_PROMPT))
				setDisplayDeleteVectorPrompt((bool)value);
			else if (valueName.Equals(VAR_EXPAND_IMAGE_ON_VECTOR_IMAGE))
				setExpandImageOnVectorMerge((bool)value);
			else if (valueName.Equals(VAR_RESPECT_DISPLAY_ORDER))
				setRespectDisplayOrder((bool)value);
			else if (valueName.Equals(VAR_CREATE_NEW_IMAGE_ON_VECTOR_IMAGE))
				setCreateNewRasterOnVectorMerge((bool)value);
		}
	}

	public partial class ImVariables : AeciIVariableWapper
	{
		public static string VAR_ENABLE_SELECTED_MASK = "EnableSelectedMask";
		public static string VAR_ENABLE_MASK_ACTIVE = "EnableMaskActive";
		public static string[] IM_VARIABLE_NAMES = new string[]
		{
			VAR_ENABLE_SELECTED_MASK,
			VAR_ENABLE_MASK_ACTIVE
		};
		/// <summary>
		/// Single-bit flags: 1, 2, 4, 8 and 16.
		/// </summary>
		private static uint kDoNotAffect = 1u;
		private static uint kHideImage = 2u;
		private static uint kHideEntity = 4u;
		private static uint kUnloadImage = 8u;
		private static uint kMaskEnabled = 16u;
		/// <summary>
		/// Each kNot mask is 65535 minus its flag, so it has every bit of the low 16 set except
		/// that flag's. ANDing with one clears that flag and keeps the other low bits, for example
		/// 6 &amp; kNotHideImage (65533) = 4. It also clears any bit above bit 15.
		/// </summary>
		private static uint kNotDoNotAffect = 65534u;
		private static uint kNotHideImage = 65533u;
		private static uint kNotHideEntity = 65531u;
		private static uint kNotUnloadImage = 65527u;
		private static uint kNotMaskEnabled = 65519u;

		public virtual string[] valueNames()
		{
			return IM_VARIABLE_NAMES;
		}
	}
}
