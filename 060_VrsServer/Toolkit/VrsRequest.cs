using System;

using Galtarix.Eclipse.Toolkit.Pages;

namespace Galtarix.Eclipse.Toolkit
{
	/// <summary>
	/// One sheet (front and back page) to be processed by the image engine.
	/// </summary>
	[Serializable]
	public class VrsRequest
	{
		/// <summary>
		/// One side of the sheet.
		/// </summary>
		[Serializable]
		public class PageInfo
		{
			public Page.AutoProfileState AutoProfileState;
			/// <summary>Image to process; null when the side has none.</summary>
			public string InputImageFilename;
			public string OutputImageFilename;
			/// <summary>Scan result of the side, handed to the engine.</summary>
			public int HVRSScanResult;
			public string ClassifierImageFilename;
			public int ClassifierConfidenceThreshold;
			/// <summary>Validator of the input image for EclipseLicenseLevel.</summary>
			public string EclipseLicenseValidator;
			public EclipseLicenseLevel EclipseLicenseLevel;
		}

		public PageInfo FrontInfo = new PageInfo();
		public PageInfo BackInfo = new PageInfo();
		public string VrsCmdString;
		public string ProfilePath;
		public int SheetSerialNumber;
		/// <summary>The engine's DSO flag.</summary>
		public int _DSO;
	}
}
