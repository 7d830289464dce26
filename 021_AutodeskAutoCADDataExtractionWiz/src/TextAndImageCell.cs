/*
 * Provides a grid text cell that draws an image at the left edge of its text. The cell's own image
 * wins; if it has none and it belongs to a TextAndImageColumn, the column's image is used. Setting
 * an image widens the cell's left padding so the base text starts after it. Paint draws the normal
 * text first, then the image on top.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <summary>
	/// Provides a DataGridViewCell that has text and image contents.
	/// </summary>
	public class TextAndImageCell : DataGridViewTextBoxCell
	{
		private TextAndImageColumn OwningTextAndImageColumn
		{
			get
			{
				return OwningColumn as TextAndImageColumn;
			}
		}

		/// <summary>
		/// base.Clone copies the standard cell state, but imageValue and imageSize are private to
		/// this class, so they are copied by hand. The clone shares the same Image object.
		/// </summary>
		public override object Clone()
		{
			TextAndImageCell cell =
				base.Clone() as TextAndImageCell;
			cell.imageValue = this.imageValue;
			cell.imageSize = this.imageSize;
			return cell;
		}

		private Image imageValue;
		public Image Image
		{
			get
			{
				// A cell outside a TextAndImageColumn can only show its own image, which may be
				// null.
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
					// Only the cell's own image changes padding; a fallback column image leaves it
					// unchanged. The left padding is replaced, not added to. For example, a 16x16
					// image with inherited padding (2,2,2,2) gives (16,2,2,2), and setting null
					// gives (0,2,2,2).
					this.imageValue = value;
					this.imageSize = value != null ? value.Size : Size.Empty;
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

			if (this.Image != null)
			{
				// Draw the image clipped to the cell.
				GraphicsContainer container = graphics.BeginContainer();

				graphics.SetClip(cellBounds);
				// The image is drawn at the cell's top-left corner at its own size, with no
				// vertical centring.
				graphics.DrawImageUnscaled(this.Image, cellBounds.Location);

				graphics.EndContainer(container);
			}
		}
	}
}
