/*
 * Describes a fill as eight fixed values: the style, a gradient direction, and for each of three
 * colours (solid, gradient start, gradient end) both a theme colour type and an explicit colour.
 * The convenience constructors all funnel into the eight-argument one, filling the slots they
 * don't use with Undefined, White and Vertical. Values are read only through getters, and equality
 * compares all eight fields, so unused slots count too. FillFormatConverter is the type converter
 * attached to it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Bribelio.WinForms
{
    /// <summary>
    /// How an area is filled: nothing, one colour or a linear gradient. Each colour may instead
    /// follow a theme colour (<see cref="ThemeComponentColorType"/>), which takes precedence when it
    /// is not Undefined. The object is immutable: change a fill by assigning a new one.
    /// </summary>
    [Serializable]
    [TypeConverter(typeof(FillFormatConverter))]
    public class FillFormat
    {
        private FillStyle m_fillStyle;
        private ThemeComponentColorType m_solidFillColorTheme;
        private Color m_solidFillColor;
        /// <summary>
        /// Stored even for a solid fill, where the convenience constructors set it to Vertical.
        /// </summary>
        private LinearGradientMode m_gradientDirection;
        private ThemeComponentColorType m_gradientStartColorTheme;
        private Color m_gradientStartColor;
        private ThemeComponentColorType m_gradientEndColorTheme;
        private Color m_gradientEndColor;

        /// <summary>A solid fill in one colour.</summary>
        public FillFormat(Color solidFillColor)
            : this(FillStyle.Solid, ThemeComponentColorType.Undefined, solidFillColor,
                LinearGradientMode.Vertical, ThemeComponentColorType.Undefined, Color.White,
                ThemeComponentColorType.Undefined, Color.White)
        {
        }

        /// <summary>A solid fill in a theme colour.</summary>
        public FillFormat(ThemeComponentColorType solidFillColorTheme)
            : this(FillStyle.Solid, solidFillColorTheme, Color.White,
                LinearGradientMode.Vertical, ThemeComponentColorType.Undefined, Color.White,
                ThemeComponentColorType.Undefined, Color.White)
        {
        }

        /// <summary>A linear gradient between two colours.</summary>
        public FillFormat(LinearGradientMode gradientDirection, Color gradientStartColor, Color gradientEndColor)
            : this(FillStyle.LinearGradient, ThemeComponentColorType.Undefined, Color.White,
                gradientDirection, ThemeComponentColorType.Undefined, gradientStartColor,
                ThemeComponentColorType.Undefined, gradientEndColor)
        {
        }

        /// <summary>A linear gradient between two theme colours.</summary>
        public FillFormat(LinearGradientMode gradientDirection, ThemeComponentColorType gradientStartColorTheme, ThemeComponentColorType gradientEndColorTheme)
            : this(FillStyle.LinearGradient, ThemeComponentColorType.Undefined, Color.White,
                gradientDirection, gradientStartColorTheme, Color.White,
                gradientEndColorTheme, Color.White)
        {
        }

        /// <summary>Any fill style with explicit colours and no theme colours.</summary>
        public FillFormat(FillStyle fillStyle, Color solidFillColor, LinearGradientMode gradientDirection,
            Color gradientStartColor, Color gradientEndColor)
            : this(fillStyle, ThemeComponentColorType.Undefined, solidFillColor,
                gradientDirection, ThemeComponentColorType.Undefined, gradientStartColor,
                ThemeComponentColorType.Undefined, gradientEndColor)
        {
        }

        /// <summary>
        /// Every setting; the parameter order is the one FillFormatConverter writes into designer
        /// code.
        /// </summary>
        public FillFormat(FillStyle fillStyle,
            ThemeComponentColorType solidFillColorTheme, Color solidFillColor,
            LinearGradientMode gradientDirection,
            ThemeComponentColorType gradientStartColorTheme, Color gradientStartColor,
            ThemeComponentColorType gradientEndColorTheme, Color gradientEndColor)
        {
            // Plain assignments with no validation: any enum value or colour is accepted, and
            // nothing checks that the filled slots match the style.
            m_fillStyle = fillStyle;
            m_solidFillColorTheme = solidFillColorTheme;
            m_solidFillColor = solidFillColor;
            m_gradientDirection = gradientDirection;
            m_gradientStartColorTheme = gradientStartColorTheme;
            m_gradientStartColor = gradientStartColor;
            m_gradientEndColorTheme = gradientEndColorTheme;
            m_gradientEndColor = gradientEndColor;
        }

        #region Properties

        public FillStyle FillStyle
        {
            get { return m_fillStyle; }
        }

        public ThemeComponentColorType SolidFillColorTheme
        {
            get { return m_solidFillColorTheme; }
        }

        /// <summary>
        /// Holds White when the solid fill was built from a theme colour, so read
        /// SolidFillColorTheme first.
        /// </summary>
        public Color SolidFillColor
        {
            get { return m_solidFillColor; }
        }

        public LinearGradientMode GradientDirection
        {
            get { return m_gradientDirection; }
        }

        public ThemeComponentColorType GradientStartColorTheme
        {
            get { return m_gradientStartColorTheme; }
        }

        public Color GradientStartColor
        {
            get { return m_gradientStartColor; }
        }

        public ThemeComponentColorType GradientEndColorTheme
        {
            get { return m_gradientEndColorTheme; }
        }

        public Color GradientEndColor
        {
            get { return m_gradientEndColor; }
        }

        #endregion

        #region Equality and Hashing

        /// <summary>
        /// Typed overload that Equals(object) delegates to.
        /// </summary>
        public bool Equals(FillFormat fillFormat)
        {
            // Casting to object makes this a reference test for null, so a null argument returns
            // false without touching its fields.
            if ((object)fillFormat == null)
            {
                return false;
            }

            // Compares every slot, used or not: a solid red fill built with the five-argument
            // constructor and a Black gradient start is unequal to new FillFormat(Color.Red),
            // whose gradient start is White. Color's == also compares names, so Color.Red and
            // Color.FromArgb(255, 0, 0) differ.
            return m_fillStyle == fillFormat.m_fillStyle &&
                m_solidFillColorTheme == fillFormat.m_solidFillColorTheme &&
                m_solidFillColor == fillFormat.m_solidFillColor &&
                m_gradientDirection == fillFormat.m_gradientDirection &&
                m_gradientStartColorTheme == fillFormat.m_gradientStartColorTheme &&
                m_gradientStartColor == fillFormat.m_gradientStartColor &&
                m_gradientEndColorTheme == fillFormat.m_gradientEndColorTheme &&
                m_gradientEndColor == fillFormat.m_gradientEndColor;
        }

        public override bool Equals(object obj)
        {
            // The as cast yields null for any object that is not a FillFormat, which the typed
            // overload turns into false.
            return this.Equals(obj as FillFormat);
        }

        public override int GetHashCode()
        {
            // Hashes only the style and the three explicit colours; theme types and direction are
            // left out, which keeps equal objects on equal hashes but lets formats differing only
            // there collide. The end colour is shifted by one so that a gradient whose start and
            // end are the same colour does not cancel to zero under XOR; a style value of 2
            // contributes 2 << 16 = 131072.
            return ((int)m_fillStyle << 16) ^ m_solidFillColor.GetHashCode() ^
                m_gradientStartColor.GetHashCode() ^ (m_gradientEndColor.GetHashCode() << 1);
        }

        #endregion
    }
}
