using System.Windows.Forms;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// This class exposes the NumericUpDownWithSelect control
	/// so that accessibility tools can get its accessible name.
	/// </summary>
	internal class AccNumUpDnAccessibleObject : Control.ControlAccessibleObject
	{
		/// <summary>
		/// Constructor -> Accessible NumericUpDownWithSelect object
		/// </summary>
		/// <param name="owner">the owning control</param>
		public AccNumUpDnAccessibleObject(NumericUpDownWithSelect owner)
			: base(owner)
		{
		}
		
		/// <summary>
		/// Gets the name of the Owner object
		/// </summary>
		public override string Name
		{
			get
			{
				// The name is never null. An unset AccessibleName yields an empty string.
				string defaultName = "";
				string ownerName = Owner.AccessibleName;
				if (ownerName != null)
					defaultName = ownerName;
				return (defaultName);
			}
			set
			{
				base.Name = value;
			}
		}
		
		/// <summary>
		/// Gets the role of the owner
		/// </summary>
		public override AccessibleRole Role
		{
			get
			{
				// An explicit AccessibleRole wins. Default is reported as List.
				AccessibleRole role = ((NumericUpDownWithSelect)Owner).AccessibleRole;
				if (role != AccessibleRole.Default)
					return role;
				return AccessibleRole.List;
			}
		}
	}
}
