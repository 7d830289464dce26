using System;
using System.Security.Cryptography;
using System.Text;

namespace Galtarix.ACConfiguration
{
	/// <summary>
	/// The configuration utility's text encryption, by which the product's processes hand each
	/// other text: mode 1 encrypts (AES, with a key and IV made from the given key string) and
	/// gives Base64, mode 0 takes such Base64 back to the text.
	/// </summary>
	public class ACConfigUtil
	{
		public string ACUtilExtended(int nMode, string strKey, string strText)
		{
			using (Aes oAes = Aes.Create())
			using (SHA256 oHash = SHA256.Create())
			{
				byte[] abyHash = oHash.ComputeHash(Encoding.UTF8.GetBytes(strKey));
				oAes.Key = abyHash;
				byte[] abyIV = new byte[16];
				Array.Copy(oHash.ComputeHash(abyHash), abyIV, 16);
				oAes.IV = abyIV;
				if (nMode == 1)
				{
					byte[] abyText = Encoding.UTF8.GetBytes(strText);
					return Convert.ToBase64String(oAes.CreateEncryptor().TransformFinalBlock(abyText, 0, abyText.Length));
				}
				byte[] abyCipher = Convert.FromBase64String(strText);
				return Encoding.UTF8.GetString(oAes.CreateDecryptor().TransformFinalBlock(abyCipher, 0, abyCipher.Length));
			}
		}
	}
}
