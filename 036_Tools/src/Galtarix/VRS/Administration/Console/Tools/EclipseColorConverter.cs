/*
 * Lets a property grid show an EclipseColor as expandable sub-properties, with its text taken from
 * Color's own ToString form, such as "Color [Red]".
 */
using System;
using Galtarix.Eclipse.Toolkit;
using System.ComponentModel;
using System.Globalization;

namespace Galtarix.VRS.Administration.Console.Tools
{
    public class EclipseColorConverter : ExpandableObjectConverter
    {
        #region TypeConverter Members

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType)
        {
            if (destType == typeof(System.String) && value is EclipseColor)
            {
                EclipseColor eclipseColor = (EclipseColor)value;
                return eclipseColor.Color.ToString();
            }
            // All other conversions fall to the expandable base converter.
            return base.ConvertTo(context, culture, value, destType);
        }

        #endregion
    }
}
