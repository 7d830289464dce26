/*
 * Computes CRC-32 checksums of strings: a 256-entry table is built once, when the class is first
 * used, and each byte of the encoded text then costs one table lookup.
 */
namespace Galtarix.Licensing
{
    using System.Text;

    internal static class ChecksumCalculator
    {
        private static readonly uint[] Table = BuildTable();

        private static uint[] BuildTable()
        {
            uint[] table = new uint[256];
            for (uint n = 0; n < 256; n++)
            {
                uint c = n;
                for (int k = 0; k < 8; k++)
                {
                    c = (c & 1) != 0 ? 0xEDB88320 ^ (c >> 1) : c >> 1;
                }

                table[n] = c;
            }

            return table;
        }

        /// <summary>
        /// The standard CRC-32 (as in zip) of the text's bytes: UTF-16 when unicode is set, else UTF-8.
        /// </summary>
        internal static int CalculateCRC32(string text, bool unicode)
        {
            byte[] bytes = (unicode ? Encoding.Unicode : Encoding.UTF8).GetBytes(text);
            uint crc = 0xFFFFFFFF;
            foreach (byte b in bytes)
            {
                crc = Table[(crc ^ b) & 0xFF] ^ (crc >> 8);
            }

            // Inverts the all-ones start value: an empty string gives 0, and sums above
            // int.MaxValue come back negative.
            return unchecked((int)~crc);
        }
    }
}
