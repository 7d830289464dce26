using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <summary>
	/// This class provides a DataGridViewCategoryColumnheader cell replacement that can contain
	/// both text and images in its contents. This class can be used as is or as a
	/// basis for more complex header cell types. This specific class allows
	/// multiple images to be added to it.
	/// </summary>
	public class TextAndMultiImageHeaderCell : DataGridViewColumnHeaderCell
	{
		/// <summary>
		/// Images are keyed by the caller's index, and each index holds at most one image.
		/// </summary>
		System.Collections.Hashtable m_imageList = new System.Collections.Hashtable();
		private int imageWidth = 0;

		public override object Clone()
		{
			TextAndMultiImageHeaderCell cell =
				base.Clone() as TextAndMultiImageHeaderCell;
			// The clone shares this header's image table, so adding or removing images on either
			// one changes what both paint.
			cell.m_imageList = this.m_imageList;
			return cell;
		}

		public void AddImage(int ImageIndex, Image image)
		{
			// A duplicate index is ignored, and the image already stored under it stays.
			if (m_imageList.ContainsKey(ImageIndex))
				return;
			m_imageList.Add(ImageIndex,image);
			imageWidth += image.Size.Width;
			Padding newPadding = this.InheritedStyle.Padding;
			this.Style.Padding =
				new Padding(imageWidth, newPadding.Top, newPadding.Right, newPadding.Bottom);
		}

		public void RemoveImage(int ImageIndex)
		{
			if (m_imageList.ContainsKey(ImageIndex))
			{
				// The width is read from the table before the entry is removed, since it cannot be
				// looked up afterwards.
				imageWidth -= (m_imageList[ImageIndex] as Image).Size.Width;
				Padding newPadding = this.InheritedStyle.Padding;
				this.Style.Padding =
					new Padding(imageWidth, newPadding.Top, newPadding.Right, newPadding.Bottom);
				m_imageList.Remove(ImageIndex);
			}
		}

		public void Clear()
		{
			m_imageList.Clear();
			// With no images the left padding returns to zero, so the text starts at the inherited
			// left edge.
			imageWidth = 0;
			Padding newPadding = this.InheritedStyle.Padding;
			this.Style.Padding =
				new Padding(imageWidth, newPadding.Top, newPadding.Right, newPadding.Bottom);
		}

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

			if (m_imageList.Count > 0)
			{
				// Draw the images clipped to the cell.
				GraphicsContainer container = graphics.BeginContainer();

				graphics.SetClip(cellBounds);
				Point startPoint = new Point(cellBounds.Location.X,cellBounds.Location.Y);
				// Images are drawn left to right in hashtable enumeration order, not index order,
				// with a 2 px gap. For example, two 16 px images start at X and X+18.
				foreach(Image image in m_imageList.Values)
				{
					int centralHeightInc = 0;
					// Images shorter than the cell are centred vertically: a 16 px image in a 24
					// px cell is offset by 4. Taller images start at the top and are clipped.
					if (cellBounds.Height > image.Height)
						centralHeightInc = (cellBounds.Height - image.Height)/2;
					graphics.DrawImageUnscaled(image, startPoint.X,startPoint.Y+centralHeightInc);
					startPoint.X += image.Size.Width +2;
				}
				graphics.EndContainer(container);
			}
		}
	}
}
