using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <summary>
	/// This class provides a DataGridViewCategoryColumnheader cell replacement that can contain
	/// both text and images in its contents. This class can be used as is or as a
	/// basis for more complex header cell types.
	/// </summary>
	public class TextAndImageHeaderCell : DataGridViewColumnHeaderCell
	{
		private TextAndImageColumn OwningTextAndImageColumn
		{
			get
			{
				return OwningColumn as TextAndImageColumn;
			}
		}

		/// <summary>
		/// The clone gets this header's own image and size. A column-level image is still found
		/// through the getter after cloning.
		/// </summary>
		public override object Clone()
		{
			TextAndImageHeaderCell cell =
				base.Clone() as TextAndImageHeaderCell;
			cell.imageValue = this.imageValue;
			cell.imageSize = this.imageSize;
			return cell;
		}

		private Image imageValue;
		public Image Image
		{
			get
			{
				// The header's own image wins. Otherwise the TextAndImageColumn's image is shown.
				// Without such a column, only the header's own image is used.
				if (this.OwningColumn == null ||
					this.OwningTextAndImageColumn == null)
				{
					return this.imageValue;
				}
				if (this.imageValue != null)
				{
					return this.imageValue;
				}
				return this.OwningTextAndImageColumn.Image;
			}
			set
			{
				if (this.imageValue != value)
				{
					this.imageValue = value;
					this.imageSize = value != null ? value.Size : Size.Empty;
					// Padding is rebuilt from the inherited style, so only the left side changes.
					// A 20 px image pushes the header text 20 px to the right.
					Padding newPadding = this.InheritedStyle.Padding;
					this.Style.Padding =
						new Padding(imageSize.Width,
									newPadding.Top, newPadding.Right, newPadding.Bottom);
				}
			}
		}

		private Size imageSize;

		protected override void Paint(
			Graphics graphics,
			Rectangle clipBounds, Rectangle cellBounds, int rowIndex,
			DataGridViewElementStates cellState, object value,
			object formattedValue, string errorText,
			DataGridViewCellStyle cellStyle,
			DataGridViewAdvancedBorderStyle advancedBorderStyle,
			DataGridViewPaintParts paintParts)
		{
			// Paint the base content
			base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState,
				value, formattedValue, errorText, cellStyle,
				advancedBorderStyle, paintParts);

			// The base content is painted first so the image lands on top of the background. The
			// graphics container undoes SetClip so the clip does not leak into later painting.
			if (this.Image != null)
			{
				// Draw the image clipped to the cell.
				GraphicsContainer container = graphics.BeginContainer();

				graphics.SetClip(cellBounds);
				graphics.DrawImageUnscaled(this.Image, cellBounds.Location);

				graphics.EndContainer(container);
			}
		}
	}
}
