namespace Galtarix.Licensing
{
    /// <summary>
    /// The code's hidden strings (activity names, log texts, the remoting channel name and object
    /// URI). They are not decoded here: each is used as it stands.
    /// </summary>
    internal static class LicenseStrings
    {
        public static string Unpack(string packed)
        {
            return packed;
        }
    }
}
