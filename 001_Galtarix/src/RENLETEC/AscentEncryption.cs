using System;
using System.Security.Cryptography;
using System.Text;

namespace Galtarix.RENLETEC
{
    /// <summary>
    /// The password encoding of the user profiles. A password is kept only in its encrypted
    /// form, which is stored in the profile XML as its character codes; a login encrypts the
    /// password given and compares. The encryption is one-way: nothing decrypts it.
    /// </summary>
    [CLSCompliant(true)]
    public class AscentEncryption
    {
        /// <summary>
        /// Encrypts the ASCII form of the string: one character (0-255) per byte of the
        /// SHA-256 hash of its ASCII bytes. An empty password stays empty.
        /// </summary>
        public virtual string EncryptStringAscii(string strPlain)
        {
            if (string.IsNullOrEmpty(strPlain))
            {
                return "";
            }

            using (SHA256 oSha = SHA256.Create())
            {
                byte[] byHash = oSha.ComputeHash(Encoding.ASCII.GetBytes(strPlain));
                StringBuilder oBuilder = new StringBuilder(byHash.Length);
                foreach (byte by in byHash)
                {
                    oBuilder.Append((char)by);
                }
                return oBuilder.ToString();
            }
        }

        /// <summary>
        /// Builds the string from its character codes as stored in XML: decimal codes
        /// separated by commas (for example "72,105"). An empty value gives an empty string.
        /// </summary>
        public static string CharCodesToString(string strCharCodes)
        {
            StringBuilder oBuilder = new StringBuilder();
            foreach (string strCode in strCharCodes.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                oBuilder.Append((char)int.Parse(strCode.Trim()));
            }
            return oBuilder.ToString();
        }
    }
}
