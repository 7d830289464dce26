/*
 * Declares option enumerations and two interfaces with no logic or state of their own; any
 * behavior comes from whatever implements or consumes them.
 */
namespace Autodesk.RasterDesign.ApplicationServices
{
	/// <summary>
	/// Members take implicit values starting at zero in declaration order, so reordering or
	/// inserting members changes their numeric values.
	/// </summary>
	public enum DetachMode
	{
		kAskBeforeDetach,
		kAlwaysDetach,
		kNeverDetach,
		kDisabled
	}

	public enum ImageOutsideMask
	{
		kDoNotAffect,
		kHideImage,
		kUnloadImage
	}

	public enum RemovalMode
	{
		kNoRub,
		kAutoRub,
		kRemDelete
	}

	public enum RemoveExistingMethod
	{
		kRub,
		kRem
	}

	public enum VectorOptions
	{
		kAlwaysDelete,
		kNeverDelete
	}

	public interface AeciIValueReactor
	{
		void valueChange(string appName);
	}

	public interface AeciIVariableWapper
	{
		string[] valueNames();

		object getValue(string valueName);

		void setValue(string valueName, object value);
	}
}
