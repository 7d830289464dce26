using System;
using System.Collections;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.RasterDesign.ManageView
{
	/// <summary>
	/// The image insertions of the active drawing (its raster images) and the one that raster commands
	/// work on.
	/// </summary>
	public class InsertionManage
	{
		private static ValueType current;

		/// <summary>
		/// One ImageInsertion per raster image of the current space: its name, and its ObjectId as
		/// Value. Null when no drawing is open. An erased image is no longer in the space, so the list
		/// that an erase asks for (forErase) is built the same way.
		/// </summary>
		public static ArrayList GetInsertions(bool forErase)
		{
			var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
			if (doc == null)
				return null;
			ArrayList insertions = new ArrayList();
			BlockTableRecord space = (BlockTableRecord)doc.Database.CurrentSpaceId.GetObject(OpenMode.ForRead);
			foreach (ObjectId id in space)
			{
				RasterImage image = id.GetObject(OpenMode.ForRead) as RasterImage;
				if (image != null)
					insertions.Add(new ImageInsertion { Name = image.Name, Value = id });
			}
			return insertions;
		}

		/// <summary>
		/// Makes the image with this ObjectId the current insertion; null clears it. Anything that is
		/// not a raster image of an open drawing is refused.
		/// </summary>
		public static void SetInsertion(ValueType insertion)
		{
			if (insertion != null && !(insertion is ObjectId && !((ObjectId)insertion).IsNull && ((ObjectId)insertion).GetObject(OpenMode.ForRead) is RasterImage))
				throw new ArgumentException("Not an image insertion: " + insertion);
			current = insertion;
		}
	}

	/// <summary>
	/// Pairs a name with a boxed value; the Value setter accepts any value type.
	/// </summary>
	public class ImageInsertion
	{
		private string name;
		private ValueType valueId;

		public string Name
		{
			get { return name; }
			set { name = value; }
		}

		public ValueType Value
		{
			get { return valueId; }
			set { valueId = value; }
		}
	}
}
