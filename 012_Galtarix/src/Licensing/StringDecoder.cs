/*
 * Recovers stored text by subtracting 5225 from each character code, and returns the result as an
 * interned string.
 */
namespace Galtarix.Licensing
{
	internal static class StringDecoder
	{
		internal static string Decode(string encoded)
		{
			char[] array = encoded.ToCharArray();
			char[] array2 = array;
			for (int i = array.Length; i > 0; i--)
			{
				int num = i;
				array[num - 1] = (char)((int)array2[num - 1] - 5225);
			}
			return string.Intern(new string(array));
		}
	}
}
