// Stand-in for the CAD system: its helpers for reading a plug-in's own resources and formatting numbers.
using System;
using System.Globalization;
using System.Resources;

namespace Autodesk.AutoCAD.Internal
{
    public static class ResourceUtil
    {
        /// <summary>Reads numbers the way FormatInvariant writes them; throws FormatException or OverflowException.</summary>
        public static double StringToDouble(string value)
        {
            return double.Parse(value, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        public static string FormatInvariant(this string format, params object[] args)
        {
            return string.Format(CultureInfo.InvariantCulture, format, args);
        }

        /// <summary>The string under key in the resources named after the type (Type.resx beside it).</summary>
        public static string GetString(Type type, string key)
        {
            return new ResourceManager(type).GetString(key, CultureInfo.CurrentUICulture);
        }

        /// <summary>The culture of the host's user interface.</summary>
        public static CultureInfo GetCultureInfo()
        {
            return CultureInfo.CurrentUICulture;
        }

        public static string FormatByLocale(Type type, string key, params object[] args)
        {
            return string.Format(CultureInfo.CurrentCulture, GetString(type, key), args);
        }
    }
}
