// Stand-in for the CAD system: a colour to and from its text (BYLAYER, BYBLOCK, a palette index or r,g,b).
using System;
using System.ComponentModel;
using System.Globalization;

namespace Autodesk.AutoCAD.Colors
{
    public class ColorConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) => sourceType == typeof(string) || sourceType == typeof(Color) || base.CanConvertFrom(context, sourceType);

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (value is Color color)
                return color;
            if (value is string text)
                return Color.Parse(text.Trim());
            return base.ConvertFrom(context, culture, value);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (value is Color color && destinationType == typeof(string))
                return color.ToString();
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
