using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Autodesk.Internal.Windows;
namespace Autodesk.AutoCAD.DataExtractionWizard
{
	// A TreeView with custom draw. Loosely based on the post at:
	// http://en.kioskea.net/ctp/node/867. Details on TreeNode.StateImageIndex are at:
	// http://www.syncfusion.com/FAQ/WindowsForms/Syncfusion/faq_static.aspx#q585q

	/// <summary>
	/// Tree view whose nodes can have their check box hidden
	/// </summary>
	public class CheckBoxTreeView : MultiSelTreeView
	{
		#region Constants

		/// <summary>
		/// TVIF_STATE tells TVM_SETITEM that only the state and statemask fields of TVITEM are
		/// meaningful.
		/// </summary>
		protected const int TVIF_STATE = 8;
		/// <summary>
		/// The state image index lives in bits 12 to 15 of the item state, so this mask limits the
		/// change to those four bits.
		/// </summary>
		protected const int TVIS_STATEIMAGEMASK = 0xF000;
		protected const int TV_FIRST = 0x1100;
		protected const int TVM_SETITEM = TV_FIRST + 63;

		#endregion /* Constants */

		#region Structures

		/// <summary>
		/// Field order and sizes must match the native TVITEM layout, because the struct is passed
		/// by reference to SendMessage.
		/// </summary>
		protected struct TVITEM {
			public int mask;
			public IntPtr hItem;
			public int state;
			public int statemask;
			public int pszText;
			public int cchTextMax;
			public int iImage;
			public int iSelectedImage;
			public int cChildren;
			public IntPtr lParam;
		}

		#endregion /* Structures */

		#region Constructors

		/// <summary>
		/// Instantiates a new tree view with check boxes
		/// </summary>
		public CheckBoxTreeView()
		{
			// Owner draw is enabled so OnDrawNode runs for every node; with the check boxes turned
			// on, a node can have its box removed by HideCheckBox.
			this.DrawMode = TreeViewDrawMode.OwnerDrawAll;
			this.CheckBoxes = true;
		}

		#endregion /* Constructors */
		#region Message Pump Methods

		[DllImport("user32.dll", EntryPoint = "SendMessage")]
		protected static extern IntPtr SendMessageTreeViewSetItem(
			IntPtr hWnd,
			int msg,
			IntPtr wParam,
			ref TVITEM tvi);

		#endregion /* Message Pump Methods */

		#region TreeViewManager Methods
		protected void TreeNode_SetStateImageIndex(TreeNode node, int index)
		{
			TVITEM item = new TVITEM();

			// Configure the TVITEM
			item.hItem = node.Handle;
			item.mask  = TVIF_STATE;
			item.statemask = TVIS_STATEIMAGEMASK;
			// Shifts the index into bits 12 to 15. For example, index 1 gives 0x1000 and index 0
			// clears the state image.
			item.state = index << 12;

			// Reading node.Handle and this.Handle creates the native handles when they are absent,
			// so calling this before the control exists forces handle creation.
			SendMessageTreeViewSetItem(this.Handle, TVM_SETITEM, IntPtr.Zero, ref item);
		}

		public void HideCheckBox(TreeNode node)
		{
			// State image 0 means no state image is drawn, so the node shows no check box.
			TreeNode_SetStateImageIndex(node, 0);
		}

		#endregion /* TreeViewManager Methods */

		#region Overrides

		protected override void OnDrawNode(DrawTreeNodeEventArgs e)
		{
			// Default drawing is kept; overriding the method is only needed for owner draw mode to
			// be active.
			e.DrawDefault = true;
			base.OnDrawNode(e);
		}

		#endregion /* Overrides */
	}
}
