/*
 * Authentication options, displayed through EnumDescriptionTypeConverter as their description
 * text, for example PlainText as "Plain Text".
 */
namespace DortaTra.WpfForms.Enums
{
    using System.ComponentModel;
    using DortaTra.WpfForms.Converters;

    [TypeConverterAttribute(typeof(EnumDescriptionTypeConverter))]
    public enum ExpressAuthenticationType
    {
        [Description("Default Credentials")]
        UseDefaultCredentials = -1,
        [Description("Base 64")]
        Base64 = 0,
        [Description("Plain Text")]
        PlainText = 1,
    }
}
