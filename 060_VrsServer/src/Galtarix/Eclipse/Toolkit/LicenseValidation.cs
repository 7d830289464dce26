using System;
using System.Text;
using System.Security.Cryptography;

using Galtarix.Eclipse.Toolkit;
using Galtarix.Eclipse.Toolkit.Pages;

namespace Galtarix.Eclipse.Toolkit
{
	/// <summary>
	/// Used to validate the Eclipse license level against input images.
	/// </summary>
	static internal class LicenseValidation
	{
		static private HashAlgorithm	m_CryptoSP = new SHA1CryptoServiceProvider();
		static private object			m_Lock = new object();

		/// <summary>
		/// Obtains an image validator for the supplied image info.
		/// </summary>
		/// <param name="imageInfo">The Eclipse image info to compute a validator for.</param>
		/// <param name="eclipseLicenseLevel">The Eclipse license level.</param>
		static internal string GetImageValidator(ImageInfo imageInfo, EclipseLicenseLevel eclipseLicenseLevel)
		{
			// Start with a fixed string that describes what these values are for.
			StringBuilder	builder = new StringBuilder("SALT_PLACEHOLDER");

			// Work in the Eclipse license level.
			builder.Append(eclipseLicenseLevel.ToString());

			// Work in the important basic image information.
			builder.Append(imageInfo.Width.ToString());
			builder.Append(imageInfo.Height.ToString());
			builder.Append(imageInfo.VerticalDPI.ToString());
			builder.Append(imageInfo.HorizontalDPI.ToString());
			builder.Append(imageInfo.BitsPerSample.ToString());
			builder.Append(imageInfo.SamplesPerPixel.ToString());

			// Make a little endian Unicode string.
			byte[]	toBeHashed = new UnicodeEncoding().GetBytes(builder.ToString());

			// Hash it.
			byte[] hashed;
			lock (m_Lock)
			{
				hashed = m_CryptoSP.ComputeHash(toBeHashed);
			}

			// Encode it for transport.
			return Convert.ToBase64String(hashed);
		}
	}
}
