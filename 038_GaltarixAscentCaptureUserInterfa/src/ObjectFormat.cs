/*
 * Bundles a font, a text brush, a background brush and a StringFormat that are used together to
 * draw text. Static factories give preset styles for page header, page footer, title, table header
 * and table body. Each preset creates its own objects and clones stock brushes, so the instance
 * owns all four. Dispose disposes whatever objects it holds, including objects passed into the
 * constructor, and the getters return null afterwards.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// Container class describing the presentation format of a form element.
	/// </summary>
	/// <remarks>
	/// At no point a Brush or Font objects are created but directly passed to the object!
	/// </remarks>
	[ComVisible(false)]
	public class ObjectFormat : IDisposable
	{
		// Constructors/Destructors
		public ObjectFormat()
				: this(new Font("Times New Roman", 14), new SolidBrush(Color.DarkGray), new SolidBrush(Color.Empty), new StringFormat())
		{

		}

		/// <summary>
		/// References are stored as given. Because Dispose later disposes these same objects, an
		/// object shared by two instances is disposed by whichever instance is disposed first.
		/// </summary>
		public ObjectFormat(Font oFont, Brush oTextBrush, Brush oBackgroundBrush, StringFormat oStringFormat)
		{
			// Let the instance just borrow the objects so no cloning is neccesary.
			m_oFont = oFont;
			m_oTextBrush = oTextBrush;
			m_oBackgroundBrush = oBackgroundBrush;
			m_oStringFormat = oStringFormat;
		}

		public static ObjectFormat DefaultPageHeader()
		{
			StringFormat oStringFormat = new StringFormat(StringFormatFlags.NoWrap);
			oStringFormat.Alignment = StringAlignment.Center;
									
			// The shared stock brushes are cloned, so Dispose frees this instance's copy and not
			// the system-wide Brushes.Black or Brushes.White.
			return new ObjectFormat(new Font("Times New Roman", 14, FontStyle.Bold), Brushes.Black.Clone() as Brush, Brushes.White.Clone() as Brush, oStringFormat);
		}

		public static ObjectFormat DefaultPageFooter()
		{
			StringFormat oStringFormat = new StringFormat(StringFormatFlags.NoWrap);
			oStringFormat.Alignment = StringAlignment.Center;
			// Far line alignment puts the footer text at the bottom of its layout rectangle.
			oStringFormat.LineAlignment = StringAlignment.Far;
						
			return new ObjectFormat(new Font("Times New Roman", 14, FontStyle.Bold), Brushes.Black.Clone() as Brush, Brushes.White.Clone() as Brush, oStringFormat);
		}

		public static ObjectFormat DefaultTitle()
		{
			StringFormat oStringFormat = new StringFormat(StringFormatFlags.NoWrap);
			oStringFormat.Alignment = StringAlignment.Center;
									
			// The title uses the header settings with an 18-point font.
			return new ObjectFormat(new Font("Times New Roman", 18, FontStyle.Bold), Brushes.Black.Clone() as Brush, Brushes.White.Clone() as Brush, oStringFormat);
		}

		/// <summary>
		/// Text is centered on both axes without wrapping, and overflow is cut with an ellipsis on
		/// a light gray background.
		/// </summary>
		public static ObjectFormat DefaultTableHeader()
		{
			StringFormat oStringFormat = new StringFormat();
			oStringFormat.Alignment = StringAlignment.Center;
			oStringFormat.LineAlignment = StringAlignment.Center;
			oStringFormat.FormatFlags = StringFormatFlags.NoWrap ;
			oStringFormat.Trimming = StringTrimming.EllipsisCharacter;
						
			return new ObjectFormat(new Font("Times New Roman", 12, FontStyle.Bold), new SolidBrush(Color.Black), new SolidBrush(Color.LightGray), oStringFormat);
		}

		public static ObjectFormat DefaultTableBody()
		{
			// No NoWrap flag is set, so body text wraps, anchored at the top-left.
			StringFormat oStringFormat = new StringFormat();
			oStringFormat.Alignment = StringAlignment.Near;
			oStringFormat.LineAlignment = StringAlignment.Near;
						
			return new ObjectFormat(new Font("Times New Roman", 12, FontStyle.Regular), Brushes.Black.Clone() as Brush, Brushes.White.Clone() as Brush, oStringFormat);
		}

		#region -- Properties --
		public Font Font
		{ get { return m_oFont; } }
		public Brush TextBrush
		{ get { return m_oTextBrush; } }
		public Brush BackgroundBrush
		{ get { return m_oBackgroundBrush; } }
		public StringFormat Format
		{ get { return m_oStringFormat; } }
		#endregion

		#region -- IDisposable implementation --

		/// <summary>
		/// Each field is nulled after disposal, so a second Dispose call does nothing.
		/// </summary>
		public void Dispose()
		{
			if (null != m_oFont)
			{
				m_oFont.Dispose();
				m_oFont = null;
			}

			if (null != m_oTextBrush)
			{
				m_oTextBrush.Dispose();
				m_oTextBrush = null;
			}

			if (null != m_oBackgroundBrush)
			{
				m_oBackgroundBrush.Dispose();
				m_oBackgroundBrush = null;
			}

			if (null != m_oStringFormat)
			{
				m_oStringFormat.Dispose();
				m_oStringFormat = null;
			}
		}
		#endregion

		private Font m_oFont;
		private Brush m_oTextBrush;
		private Brush m_oBackgroundBrush;
		private StringFormat m_oStringFormat;
	}
}
