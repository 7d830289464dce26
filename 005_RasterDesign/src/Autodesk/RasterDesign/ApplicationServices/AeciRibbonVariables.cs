/*
 * Keeps each ribbon setting in a static field, so all instances of a class share one value for the
 * process, starting from the defaults given here. Each setValue compares the name against the
 * class's name constants in order, converts the value to the field's type, stores it, and then
 * calls the event manager with that name. A name that matches nothing returns before any event.
 * MgVariables has one typed setter per setting instead, and ImVariables also reads its values back
 * by name.
 */
using System;

namespace Autodesk.RasterDesign.ApplicationServices
{
	/// <summary>
	/// The setting values behind the providers of AeciVariableWrappers.cs, kept for the session. Every setter
	/// tells the listeners of the name through AeciRibbonEventManager. Numbers and choices are taken
	/// as any convertible value, since the ribbon writes them as int, double or enum.
	/// </summary>
	public partial class RSnapVariables
	{
		/// <summary>
		/// These are the defaults the session starts with; nothing here saves or reloads them.
		/// </summary>
		private static bool s_centerSnap = true, s_cornerSnap = true, s_edgeSnap = true, s_endSnap = true, s_intersectionSnap = true;
		private static int s_windowSize = 10;
		private static bool s_snapOn = true, s_showRSnapAperture = true, s_overrideSnap, s_overrideOrtho, s_overridePolarTracking;

		public bool centerSnap() { return s_centerSnap; }
		public bool cornerSnap() { return s_cornerSnap; }
		public bool edgeSnap() { return s_edgeSnap; }
		public bool endSnap() { return s_endSnap; }
		public bool intersectionSnap() { return s_intersectionSnap; }
		public int windowSize() { return s_windowSize; }
		public bool snapOn() { return s_snapOn; }
		public bool showRSnapAperture() { return s_showRSnapAperture; }
		public bool overrideSnap() { return s_overrideSnap; }
		public bool overrideOrtho() { return s_overrideOrtho; }
		public bool overridePolarTracking() { return s_overridePolarTracking; }

		public virtual void setValue(string valueName, object value)
		{
			// Equals compares ordinally and with case. Convert.ToBoolean turns a nonzero number
			// into true and parses "True" or "false" text; a null value gives false, and
			// Convert.ToInt32(null) gives 0. When a conversion throws, the field keeps its old
			// value and no event goes out.
			if (valueName.Equals(VAR_CENTER_SNAP)) s_centerSnap = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_CORNER_SNAP)) s_cornerSnap = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_EDGE_SNAP)) s_edgeSnap = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_END_SNAP)) s_endSnap = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_INTERSECTION_SNAP)) s_intersectionSnap = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_WINDOW_SIZE)) s_windowSize = Convert.ToInt32(value);
			else if (valueName.Equals(VAR_SNAP_ON)) s_snapOn = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_SHOW_SNAP_APERTURE)) s_showRSnapAperture = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_OVERRIDE_SNAP)) s_overrideSnap = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_OVERRIDE_ORTHO)) s_overrideOrtho = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_OVERRIDE_POLAR_TRACKING)) s_overridePolarTracking = Convert.ToBoolean(value);
			else return;
			// The event goes out after the store, so a listener that reads the getter sees the new
			// value; it also goes out when the value did not change.
			AeciRibbonEventManager.dispatchEvent(valueName);
		}
	}

	public partial class IbVariables
	{
		private static int s_rubWidth = 3;
		private static bool s_shiftLeftClickSelectMode;
		private static DetachMode s_imageDetachMode = DetachMode.kAskBeforeDetach;

		public int rubWidth() { return s_rubWidth; }
		public bool shiftLeftClickSelectMode() { return s_shiftLeftClickSelectMode; }
		public DetachMode imageDetachMode() { return s_imageDetachMode; }

		public virtual void setValue(string valueName, object value)
		{
			// Convert.ToInt32 rounds a double to the nearest integer, with halves to even, so 2.5
			// stores 2 and 3.5 stores 4. The detach mode is converted to int and then cast, so it
			// takes an enum value as well as its number; a number with no matching DetachMode
			// member is stored as it is.
			if (valueName.Equals(VAR_RUB_WIDTH)) s_rubWidth = Convert.ToInt32(value);
			else if (valueName.Equals(VAR_SHIFT_LEFT_CLICK_SELECT)) s_shiftLeftClickSelectMode = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_DETACH_MODE)) s_imageDetachMode = (DetachMode)Convert.ToInt32(value);
			else return;
			AeciRibbonEventManager.dispatchEvent(valueName);
		}
	}

	public partial class RemVariables
	{
		private static int s_hiliteColor = 249;

		/// <summary>
		/// A colour index of the CAD system's palette.
		/// </summary>
		public int hiliteColor() { return s_hiliteColor; }

		public virtual void setValue(string valueName, object value)
		{
			// This class has one setting, so any other name returns without an event.
			if (!valueName.Equals(VAR_HILITE_COLOR))
				return;
			s_hiliteColor = Convert.ToInt32(value);
			AeciRibbonEventManager.dispatchEvent(valueName);
		}
	}

	public partial class SkVariables
	{
		private static double s_maxJumpLength = 10.0, s_maxDashLength = 5.0, s_maxBlankLength = 5.0;
		private static bool s_stopAtInt = true;

		public double maxJumpLength() { return s_maxJumpLength; }
		public bool stopAtInt() { return s_stopAtInt; }
		public double maxDashLength() { return s_maxDashLength; }
		public double maxBlankLength() { return s_maxBlankLength; }

		public virtual void setValue(string valueName, object value)
		{
			// The lengths take any convertible number, so an int 10 from the ribbon stores 10.0;
			// text is parsed with the current culture.
			if (valueName.Equals(VAR_MAX_JUMP_LENGTH)) s_maxJumpLength = Convert.ToDouble(value);
			else if (valueName.Equals(VAR_RASTER_STOP_AT_INTERACTION)) s_stopAtInt = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_MAX_DASH_LENGTH)) s_maxDashLength = Convert.ToDouble(value);
			else if (valueName.Equals(VAR_MAX_BLANK_LENGTH)) s_maxBlankLength = Convert.ToDouble(value);
			else return;
			AeciRibbonEventManager.dispatchEvent(valueName);
		}
	}

	public partial class VtVariables
	{
		private static RemovalMode s_removalMode = RemovalMode.kNoRub;
		private static bool s_panToDecisionPt = true, s_autoCloseLoops = true, s_stopAtVectorInt = true;
		private static double s_closedLoopsTol = 1.0;

		public RemovalMode removalMode() { return s_removalMode; }
		public bool panToDecisionPt() { return s_panToDecisionPt; }
		public bool autoCloseLoops() { return s_autoCloseLoops; }
		public double closedLoopsTol() { return s_closedLoopsTol; }
		public bool stopAtVectorInt() { return s_stopAtVectorInt; }

		public virtual void setValue(string valueName, object value)
		{
			// As with DetachMode, the removal mode goes through int, so both an enum value and its
			// number work.
			if (valueName.Equals(VAR_REMOVE_MODE)) s_removalMode = (RemovalMode)Convert.ToInt32(value);
			else if (valueName.Equals(VAR_PAN_TO_DECISION_POINT)) s_panToDecisionPt = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_AUTO_CLOSE_LOOPS)) s_autoCloseLoops = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_CLOSE_LOOP_TOLERACE)) s_closedLoopsTol = Convert.ToDouble(value);
			else if (valueName.Equals(VAR_VECTOR_STOP_AT_INTERACTION)) s_stopAtVectorInt = Convert.ToBoolean(value);
			else return;
			AeciRibbonEventManager.dispatchEvent(valueName);
		}
	}

	public partial class MgVariables
	{
		private static VectorOptions s_deleteVectorOption = VectorOptions.kAlwaysDelete;
		private static bool s_displayDeleteVectorPrompt = true, s_expandImageOnVectorMerge = true, s_respectDisplayOrder = true, s_createNewRasterOnVectorMerge;

		public VectorOptions deleteVectorOption() { return s_deleteVectorOption; }
		public bool displayDeleteVectorPrompt() { return s_displayDeleteVectorPrompt; }
		public bool expandImageOnVectorMerge() { return s_expandImageOnVectorMerge; }
		public bool respectDisplayOrder() { return s_respectDisplayOrder; }
		public bool createNewRasterOnVectorMerge() { return s_createNewRasterOnVectorMerge; }

		/// <summary>
		/// These setters take the typed value, so no conversion can fail. Each one dispatches its
		/// setting's name constant even when the value is the same.
		/// </summary>
		public void setDeleteVectorOption(VectorOptions value) { s_deleteVectorOption = value; AeciRibbonEventManager.dispatchEvent(VAR_DELETE_VECTOR_OPTION); }
		public void setDisplayDeleteVectorPrompt(bool value) { s_displayDeleteVectorPrompt = value; AeciRibbonEventManager.dispatchEvent(VAR_DISPLAY_DELETE_VECTOR_PROMPT); }
		public void setExpandImageOnVectorMerge(bool value) { s_expandImageOnVectorMerge = value; AeciRibbonEventManager.dispatchEvent(VAR_EXPAND_IMAGE_ON_VECTOR_IMAGE); }
		public void setRespectDisplayOrder(bool value) { s_respectDisplayOrder = value; AeciRibbonEventManager.dispatchEvent(VAR_RESPECT_DISPLAY_ORDER); }
		public void setCreateNewRasterOnVectorMerge(bool value) { s_createNewRasterOnVectorMerge = value; AeciRibbonEventManager.dispatchEvent(VAR_CREATE_NEW_IMAGE_ON_VECTOR_IMAGE); }
	}

	public partial class ImVariables
	{
		/// <summary>
		/// Both mask settings start false, the default of a bool field.
		/// </summary>
		private static bool s_enableSelectedMask, s_enableMaskActive;

		/// <summary>
		/// The stored bools come back boxed; any other name gives null instead of an error.
		/// </summary>
		public virtual object getValue(string valueName)
		{
			if (valueName.Equals(VAR_ENABLE_SELECTED_MASK))
				return s_enableSelectedMask;
			if (valueName.Equals(VAR_ENABLE_MASK_ACTIVE))
				return s_enableMaskActive;
			return null;
		}

		public virtual void setValue(string valueName, object value)
		{
			if (valueName.Equals(VAR_ENABLE_SELECTED_MASK)) s_enableSelectedMask = Convert.ToBoolean(value);
			else if (valueName.Equals(VAR_ENABLE_MASK_ACTIVE)) s_enableMaskActive = Convert.ToBoolean(value);
			else return;
			AeciRibbonEventManager.dispatchEvent(valueName);
		}
	}

	internal partial class AeciRibbonDictionary
	{
		/// <summary>
		/// Created lazily like the data dictionary, on the first listener or event.
		/// </summary>
		public static AeciRibbonDictionary getInstance()
		{
			// The first call creates the dictionary, and every later call returns that same one.
			if (instance == null)
				instance = new AeciRibbonDictionary();
			return instance;
		}
	}
}
