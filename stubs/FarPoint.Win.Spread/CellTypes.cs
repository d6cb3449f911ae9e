// Stands in for the cell types of FarPoint Spread for Windows Forms
// (FarPoint.Win.Spread.CellType): they turn a cell's value into its text and back.
using System;
using System.Drawing;
using System.Globalization;

namespace FarPoint.Win.Spread.CellType
{
    public enum DateTimeFormat { UserDefined }
    public enum LeadingZero { UseRegional }

    public abstract class BaseCellType
    {
        public StringTrimming StringTrim { get; set; } = StringTrimming.None;

        internal virtual bool Wrap => false;

        internal virtual string Format(object value)
        {
            return Convert.ToString(value, CultureInfo.CurrentCulture) ?? string.Empty;
        }

        internal virtual object Parse(string text)
        {
            return text;
        }
    }

    public class TextCellType : BaseCellType
    {
        public bool ReadOnly { get; set; }
        public bool WordWrap { get; set; }
        public bool Static { get; set; }

        internal override bool Wrap => WordWrap;
    }

    public class NumberCellType : BaseCellType
    {
        public int DecimalPlaces { get; set; } = 2;
        public LeadingZero LeadingZero { get; set; }
        public double MaximumValue { get; set; } = double.MaxValue;
        public double MinimumValue { get; set; } = double.MinValue;

        internal override string Format(object value)
        {
            if (SheetView.IsNumber(value))
                return Convert.ToDouble(value).ToString("F" + DecimalPlaces, CultureInfo.CurrentCulture);
            return base.Format(value);
        }

        /// <summary>
        /// The parsed number is not held to MinimumValue or MaximumValue in this stub, unlike
        /// Spread's number cell, which keeps entries within those limits.
        /// </summary>
        internal override object Parse(string text)
        {
            double d;
            if (string.IsNullOrEmpty(text)) return null;
            return double.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, out d) ? (object)d : text;
        }
    }

    public class DateTimeCellType : BaseCellType
    {
        public DateTimeFormat DateTimeFormat { get; set; }
        public string UserDefinedFormat { get; set; }

        /// <summary>
        /// UserDefinedFormat is used whenever it is set, whatever DateTimeFormat says.
        /// </summary>
        internal override string Format(object value)
        {
            if (value is DateTime)
                return ((DateTime)value).ToString(string.IsNullOrEmpty(UserDefinedFormat) ? "G" : UserDefinedFormat, CultureInfo.CurrentCulture);
            return base.Format(value);
        }

        internal override object Parse(string text)
        {
            DateTime dt;
            if (string.IsNullOrEmpty(text)) return null;
            if (!string.IsNullOrEmpty(UserDefinedFormat) &&
                DateTime.TryParseExact(text, UserDefinedFormat, CultureInfo.CurrentCulture, DateTimeStyles.None, out dt))
                return dt;
            return DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, out dt) ? (object)dt : text;
        }
    }

    public class CheckBoxCellType : BaseCellType
    {
        internal override object Parse(string text)
        {
            bool b;
            if (string.IsNullOrEmpty(text)) return null;
            return bool.TryParse(text, out b) ? (object)b : text;
        }
    }
}
