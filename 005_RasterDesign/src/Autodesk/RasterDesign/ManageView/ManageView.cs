using System;

namespace Autodesk.RasterDesign.ManageView
{
	public class InsertionManage
	{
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
