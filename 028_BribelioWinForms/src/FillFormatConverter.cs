using System;
using System.CodeDom;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Reflection;

namespace Bribelio.WinForms
{
   /// <summary>A type converter for a fill format struct.</summary>
   public class FillFormatConverter : ExpandableObjectConverter
   {
      #region SpecifyStandardValuesSupported / SupportsStandardValues

      /// <summary>Specifies whether this object supports a standard set of values that can be picked from a list.</summary>
      /// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
      /// <returns>Always returns false.</returns>
      public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
      {
         // False means the property grid shows no pick list for this type, whatever
         // GetStandardValues returns.
         return false;
      }

      /// <summary>Returns a collection of standard FillFormat objects to be used for design-time selection.</summary>
      /// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
      /// <returns>Returns StandardValuesCollection by calling base class.</returns>
      public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
      {
         return base.GetStandardValues(context);
      }
      #endregion

      #region ConvertFrom
      /// <summary>Returns whether or not this class can convert from another type.</summary>
      /// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
      /// <param name="sourceType">A Type that represents the type you want to convert from.</param>
      /// <returns>Returns True if sourceType is a string, else it returns result of base class.</returns>
      public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
      {
         // Strings are the text form that ConvertTo writes and the property grid shows and edits.
         if (sourceType == typeof(string))
         {
            return true;
         }

         return base.CanConvertFrom(context, sourceType);
      }

      /// <summary>Converts the given object to the type of this converter.</summary>
      /// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
      /// <param name="culture">The CultureInfo to use as the current culture.</param>
      /// <param name="value">The Object to convert.</param>
      /// <returns>Returns an object representing the converted value.</returns>
      public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
      {
         FillFormat Format = null;

         // A null input gives null rather than an exception.
         if (value == null)
         {
            return null;
         }

         // Every failure inside this block becomes the one ArgumentException below: an enum name
         // that does not parse, a null field or a wrong field count. The original exception is not
         // kept as the inner exception.
         try
         {
            Type ValueType = value.GetType();

            if (ValueType.Equals(typeof(string)))
            {
               string TextValue = (string)value;
               // Fields are split on ';' and trimmed, so the "; " separators written by ConvertTo
               // parse the same as bare ';'.
               string[] Values = TextValue.Split(';');
               for (int Index = 0; Index < Values.Length; Index++)
               {
                  Values[Index] = Values[Index].Trim();
               }

               // Eight fields follow the order ConvertTo writes: style, solid theme, solid color,
               // direction, start theme, start color, end theme, end color. Enum.Parse here is
               // case-sensitive and also accepts numeric text.
               if (Values.Length == 8)
               {
                  // Color.FromName does not throw on an unknown name. It returns a color that is
                  // not a known color, so a bad color field never reaches the catch.
                  Format = new FillFormat((FillStyle)Enum.Parse(typeof(FillStyle), Values[0]),
                                          (ThemeComponentColorType)Enum.Parse(typeof(ThemeComponentColorType), Values[1]),
                                          Color.FromName(Values[2]),
                                          (LinearGradientMode)Enum.Parse(typeof(LinearGradientMode), Values[3]),
                                          (ThemeComponentColorType)Enum.Parse(typeof(ThemeComponentColorType), Values[4]),
                                          Color.FromName(Values[5]),
                                          (ThemeComponentColorType)Enum.Parse(typeof(ThemeComponentColorType), Values[6]),
                                          Color.FromName(Values[7]));
               }
               else if (Values.Length == 5)
               {
                  // The five-field form leaves out the three theme types: style, solid color,
                  // direction, start color, end color.
                  Format = new FillFormat((FillStyle)Enum.Parse(typeof(FillStyle), Values[0]),
                                          Color.FromName(Values[1]),
                                          (LinearGradientMode)Enum.Parse(typeof(LinearGradientMode), Values[2]),
                                          Color.FromName(Values[3]),
                                          Color.FromName(Values[4]));
               }
               else
               {
                  // Any other count ends up as the ArgumentException below. One example is seven
                  // fields after a separator was deleted.
                  throw new InvalidOperationException();
               }
            }
         }
         catch
         {
            throw new ArgumentException("Unable to deserialize string to a FillFormat object.");
         }

         // A value that is neither null nor a string skips the string branch and comes back as
         // null. The base converter is not asked.
         return Format;
      }
      #endregion

      #region ConvertTo

      /// <summary>Returns whether or not this class can convert to another type.</summary>
      /// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
      /// <param name="destinationType">A Type that represents the type you want to convert to.</param>
      /// <returns>If destinationType is a InstanceDescriptor or a string then it returns True else it returns the result of base class.</returns>
      public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
      {
         // An InstanceDescriptor lets the code serializer write a FillFormat constructor call into
         // the designer-generated code.
         if (destinationType == typeof(InstanceDescriptor))
         {
            return true;
         }

         if (destinationType == typeof(string))
         {
            return true;
         }

         return base.CanConvertTo(context, destinationType);
      }

      /// <summary>Converts the given value object to the specified type, using the arguments.</summary>
      /// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
      /// <param name="culture">The CultureInfo to use as the current culture.</param>
      /// <param name="value">The Object to convert.</param>
      /// <param name="destinationType">The Type to convert the value parameter to.</param>
      /// <returns>If destinationType is a string then an string representation of value is returned.
      /// If destinationType is a InstanceDescriptor then a InstanceDescriptor representation of value is returned, else the result of base is returned.</returns>
      /// <exception cref="ArgumentNullException">destinationType is null</exception>
      /// <exception cref="InvalidCastException">value is not of type FillFormat</exception>
      public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
      {
         if (value != null)
         {
            // This is a direct cast, so a value of any other type throws InvalidCastException.
            FillFormat Format = (FillFormat)value;

            if (destinationType == typeof(string))
            {
               // The eight fields are joined with "; " in the same order as the eight-field branch
               // of ConvertFrom.
               string Text = Enum.GetName(typeof(FillStyle), Format.FillStyle) + "; " +
                             Enum.GetName(typeof(ThemeComponentColorType), Format.SolidFillColorTheme) + "; " +
                             Format.SolidFillColor.Name + "; " +
                             Enum.GetName(typeof(LinearGradientMode), Format.GradientDirection) + "; " +
                             Enum.GetName(typeof(ThemeComponentColorType), Format.GradientStartColorTheme) + "; " +
                             Format.GradientStartColor.Name + "; " +
                             Enum.GetName(typeof(ThemeComponentColorType), Format.GradientEndColorTheme) + "; " +
                             Format.GradientEndColor.Name;

               return Text;
            }
            else if (destinationType == typeof(InstanceDescriptor))
            {
               // Generate the desired InstanceDescriptor
               Type[] ParameterTypes = new Type[8];
               object[] ParameterValues = new object[8];
               // Index is advanced after each value and type pair, so the two arrays stay aligned
               // slot by slot.
               int Index = 0;

               // The order of these slots must match the parameter order of the eight-argument
               // FillFormat constructor. The values are passed to it positionally.
               ParameterValues[Index] = Format.FillStyle;
               ParameterTypes[Index] = typeof(FillStyle);
               Index++;
               ParameterValues[Index] = Format.SolidFillColorTheme;
               ParameterTypes[Index] = typeof(ThemeComponentColorType);
               Index++;
               ParameterValues[Index] = Format.SolidFillColor;
               ParameterTypes[Index] = typeof(Color);
               Index++;
               ParameterValues[Index] = Format.GradientDirection;
               ParameterTypes[Index] = typeof(LinearGradientMode);
               Index++;
               ParameterValues[Index] = Format.GradientStartColorTheme;
               ParameterTypes[Index] = typeof(ThemeComponentColorType);
               Index++;
               ParameterValues[Index] = Format.GradientStartColor;
               ParameterTypes[Index] = typeof(Color);
               Index++;
               ParameterValues[Index] = Format.GradientEndColorTheme;
               ParameterTypes[Index] = typeof(ThemeComponentColorType);
               Index++;
               ParameterValues[Index] = Format.GradientEndColor;
               ParameterTypes[Index] = typeof(Color);

               // GetConstructor matches the exact sequence of parameter types and returns null if
               // FillFormat has no such public constructor.
               ConstructorInfo Constructor = typeof(FillFormat).GetConstructor(ParameterTypes);
               return new InstanceDescriptor(Constructor, ParameterValues);
            }
         }

         // A null value, or a destination other than string or InstanceDescriptor, goes to the
         // base converter.
         return base.ConvertTo(context, culture, value, destinationType);
      }
      #endregion

      #region CreateInstance
      /// <summary>Returns whether changing a value on this object requires a call to CreateInstance</summary>
      /// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
      /// <returns>This method always returns true</returns>
      public override bool GetCreateInstanceSupported(ITypeDescriptorContext context)
      {
         // True makes the property grid rebuild the whole FillFormat through CreateInstance when
         // one sub-property is edited.
         return true;
      }

      /// <summary>Creates an instance of FillFormat using the specified context, given a set of property values for the object.</summary>
      /// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
      /// <param name="propertyValues">An IDictionary of new property values.</param>
      /// <returns>An object representing the given IDictionary, or a null reference (Nothing in Visual Basic) if the object cannot be created.</returns>
      /// <exception cref="InvalidOperationException">Properties count was out of range</exception>
      public override object CreateInstance(ITypeDescriptorContext context, System.Collections.IDictionary propertyValues)
      {
         FillFormat Format = null;

         // The entry count picks the constructor, and entries are looked up by property name. A
         // missing key gives null, and unboxing null to an enum or Color throws
         // NullReferenceException.
         if (propertyValues.Count == 8)
         {
            Format = new FillFormat((FillStyle)propertyValues["FillStyle"],
                                    (ThemeComponentColorType)propertyValues["SolidFillColorTheme"],
                                    (Color)propertyValues["SolidFillColor"],
                                    (LinearGradientMode)propertyValues["GradientDirection"],
                                    (ThemeComponentColorType)propertyValues["GradientStartColorTheme"],
                                    (Color)propertyValues["GradientStartColor"],
                                    (ThemeComponentColorType)propertyValues["GradientEndColorTheme"],
                                    (Color)propertyValues["GradientEndColor"]);
         }
         else if (propertyValues.Count == 5)
         {
            // Five entries map to the constructor without theme types.
            Format = new FillFormat((FillStyle)propertyValues["FillStyle"],
                                    (Color)propertyValues["SolidFillColor"],
                                    (LinearGradientMode)propertyValues["GradientDirection"],
                                    (Color)propertyValues["GradientStartColor"],
                                    (Color)propertyValues["GradientEndColor"]);
         }
         else
         {
            // Any count other than 8 or 5 cannot be mapped to a constructor.
            throw new InvalidOperationException("Unable to generate a FillFormat object.");
         }
         return Format;
      }
      #endregion
   }
}
