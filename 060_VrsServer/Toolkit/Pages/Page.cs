namespace Galtarix.Eclipse.Toolkit.Pages
{
	/// <summary>
	/// A scanned page.
	/// </summary>
	public sealed class Page
	{
		/// <summary>
		/// What the engine does with the page: process it with a profile, with a document class, or classify it.
		/// </summary>
		public enum AutoProfileState
		{
			StateProfile,
			StateDocClass,
			StateClassify
		}
	}
}
