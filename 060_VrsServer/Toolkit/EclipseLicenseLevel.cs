namespace Galtarix.Eclipse.Toolkit
{
	/// <summary>
	/// Licence levels of the image engine, lowest first.
	/// </summary>
	public enum EclipseLicenseLevel
	{
		eclipseLicense1Page = 1,
		eclipseLicenseProfessional = 2,
		eclipseLicenseUnlimited = 3
	}
}
