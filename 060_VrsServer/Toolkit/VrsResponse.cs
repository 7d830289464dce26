using System;

namespace Galtarix.Eclipse.Toolkit
{
	/// <summary>
	/// The result of one request: the profile or class found, its confidence and the time taken (seconds).
	/// </summary>
	[Serializable]
	public class VrsResponse
	{
		public string ProfileName;
		public int Confidence;
		public float CPUTime;
		public float ElapsedTime;
		public int SheetSerialNumber;

		public VrsResponse(string profileName, int confidence)
		{
			ProfileName = profileName;
			Confidence = confidence;
		}
	}
}
