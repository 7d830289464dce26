namespace Galtarix.ACConfiguration
{
	/// <summary>
	/// The product's configuration XML (root element ACConfig).
	/// </summary>
	public interface IACConfig
	{
		/// <summary>Chooses the installation; a null or empty server path means AscentInfo's.</summary>
		void Initialize(string strServerPath, string strLocalPath);

		/// <summary>The configuration XML.</summary>
		string Read();

		/// <summary>Replaces the configuration XML.</summary>
		void Write(string strXml);
	}
}
