/*
 * Extension helpers that map enum values to their Description attribute text and turn such text
 * back into a DriveType.
 */
using System;
using System.ComponentModel;
using System.Reflection;

namespace DesktopConnectorInterop
{
    public static class ExtensionUtils
    {
        public static string GetDescription<T>(this T enumerationValue) where T : struct
        {
            var type = enumerationValue.GetType();
            if (!type.IsEnum)
            {
                throw new ArgumentException("EnumerationValue must be of Enum type", "enumerationValue");
            }

            // Looks up the member by the value's name. A value with no named member, such as an
            // undefined number, yields no member and falls through to ToString.
            var memberInfo = type.GetMember(enumerationValue.ToString());
            if (memberInfo != null && memberInfo.Length > 0)
            {
                var attrs = memberInfo[0].GetCustomAttributes(typeof(DescriptionAttribute), false);
                if (attrs != null && attrs.Length > 0)
                {
                    return ((DescriptionAttribute)attrs[0]).Description;
                }
            }

            return enumerationValue.ToString();
        }

        public static DriveType Desc2DriveType(this string description)
        {
            foreach (DriveType driveType in Enum.GetValues(typeof(DriveType)))
            {
                // A case-sensitive ordinal comparison over every DriveType. The first match wins,
                // and a null or unmatched description gives Undefined.
                if (driveType.GetDescription().Equals(description)) return driveType;
            }
            return DriveType.Undefined;
        }
    }
}
