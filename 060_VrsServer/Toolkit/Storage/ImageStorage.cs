namespace Galtarix.Eclipse.Toolkit.Storage
{
	/// <summary>
	/// The image storage that a worker opens before it reads images and closes when it stops.
	/// Images are files read and written through System.Drawing, which starts and releases its codecs itself,
	/// so the storage holds nothing of its own.
	/// </summary>
	public static class ImageStorage
	{
		public static void Initialize()
		{
		}

		public static void Terminate()
		{
		}
	}
}
