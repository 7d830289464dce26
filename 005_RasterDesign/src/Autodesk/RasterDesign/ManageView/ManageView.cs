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
		/// <summary>
		/// One ImageInsertion per raster image of the current space: its name, and its ObjectId as
		/// Value; empty when no drawing is open. An erased image is no longer in the space, so the list
		/// that an erase asks for (forErase) is built the same way.
		/// </summary>
		public static ArrayList GetInsertions(bool forErase)
		{
			var doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
			ArrayList insertions = new ArrayList();
			if (doc == null)
				return insertions;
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
		/// The ribbon's pick of the insertion (null: none) for the raster commands, which aren't here;
		/// nothing here reads it.
		/// </summary>
		public static void SetInsertion(ValueType insertion)
		{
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
