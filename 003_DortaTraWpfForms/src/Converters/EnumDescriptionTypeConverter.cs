/*
 * Converts enum values to strings using their Description attribute, so
 * ExpressAuthenticationType.Base64 displays as "Base 64". Conversions to any other type are left
 * to EnumConverter.
 */
namespace DortaTra.WpfForms.Converters
{
    using System;
    using System.ComponentModel;
    using System.Globalization;
    using System.Reflection;

    public class EnumDescriptionTypeConverter : EnumConverter
    {
        public EnumDescriptionTypeConverter(Type type)
            : base(type)
        {
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string))
            {
                if (value != null)
                {
                    // GetField finds only named members. An undefined numeric value or a flags
                    // combination has no field and yields an empty string, as does a null value.
                    FieldInfo fi = value.GetType().GetField(value.ToString());
                    if (fi != null)
                    {
                        var attributes = (DescriptionAttribute[])fi.GetCustomAttributes(typeof(DescriptionAttribute), false);
                        // A missing or empty description falls back to the member name.
                        return ((attributes.Length > 0) && (!string.IsNullOrEmpty(attributes[0].Description))) ? attributes[0].Description : value.ToString();
                    }
                }

                return string.Empty;
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }
    }
}
