// Stands in for the formula engine of FarPoint Spread for Windows Forms: the client writes
// AVERAGE, MAX, MIN and STDEV over an A1 range (for example "AVERAGE(B4:B11)"); these are
// computed here. References move with inserted and removed rows.
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace FarPoint.Win.Spread
{
    internal sealed class Formula
    {
        private static readonly Regex s_pattern = new Regex(
            @"^\s*=?\s*([A-Za-z]+)\s*\(\s*([A-Za-z]+)(\d+)\s*(?::\s*([A-Za-z]+)(\d+))?\s*\)\s*$");

        private readonly string m_text;
        internal readonly string Function;
        internal int Row1, Column1, Row2, Column2;

        private Formula(string text, string function)
        {
            m_text = text;
            Function = function;
        }

        internal bool IsParsed => Function != null;

        internal static Formula Parse(string text)
        {
            Match m = s_pattern.Match(text ?? string.Empty);
            if (!m.Success) return new Formula(text, null);
            var f = new Formula(text, m.Groups[1].Value.ToUpperInvariant());
            f.Column1 = ColumnIndex(m.Groups[2].Value);
            f.Row1 = int.Parse(m.Groups[3].Value) - 1;
            f.Column2 = m.Groups[4].Success ? ColumnIndex(m.Groups[4].Value) : f.Column1;
            f.Row2 = m.Groups[5].Success ? int.Parse(m.Groups[5].Value) - 1 : f.Row1;
            return f;
        }

        internal static int ColumnIndex(string letters)
        {
            int index = 0;
            foreach (char ch in letters.ToUpperInvariant()) index = index * 26 + (ch - 'A' + 1);
            return index - 1;
        }

        internal static string ColumnLetters(int index)
        {
            string s = string.Empty;
            for (index++; index > 0; index = (index - 1) / 26) s = (char)('A' + (index - 1) % 26) + s;
            return s;
        }

        /// <summary>Moves the row references at or below <paramref name="row"/> by <paramref name="count"/>.</summary>
        internal void ShiftRows(int row, int count)
        {
            if (Row1 >= row) Row1 = Math.Max(row, Row1 + count);
            if (Row2 >= row) Row2 = Math.Max(row, Row2 + count);
        }

        /// <summary>The formula text with its references, <paramref name="rowOffset"/> rows further down.</summary>
        internal string ToText(int rowOffset)
        {
            if (!IsParsed) return m_text;
            string range = ColumnLetters(Column1) + (Row1 + 1 + rowOffset);
            if (Row2 != Row1 || Column2 != Column1) range += ":" + ColumnLetters(Column2) + (Row2 + 1 + rowOffset);
            return Function + "(" + range + ")";
        }

        /// <summary>The result as a Double, or an error text such as "#DIV/0!".</summary>
        internal object Evaluate(SheetView sheet)
        {
            if (!IsParsed) return "#NAME?";
            var values = new List<double>();
            for (int r = Math.Min(Row1, Row2); r <= Math.Max(Row1, Row2) && r < sheet.RowCount; r++)
                for (int c = Math.Min(Column1, Column2); c <= Math.Max(Column1, Column2) && c < sheet.ColumnCount; c++)
                {
                    object v = sheet.GetValue(r, c);
                    if (SheetView.IsNumber(v) && !(v is bool)) values.Add(Convert.ToDouble(v));
                }
            double sum = 0, max = double.MinValue, min = double.MaxValue;
            foreach (double v in values) { sum += v; max = Math.Max(max, v); min = Math.Min(min, v); }
            switch (Function)
            {
                case "AVERAGE":
                    return values.Count == 0 ? (object)"#DIV/0!" : sum / values.Count;
                case "MAX":
                    return values.Count == 0 ? 0.0 : max;
                case "MIN":
                    return values.Count == 0 ? 0.0 : min;
                case "STDEV":
                    if (values.Count < 2) return "#DIV/0!";
                    double mean = sum / values.Count, squares = 0;
                    foreach (double v in values) squares += (v - mean) * (v - mean);
                    return Math.Sqrt(squares / (values.Count - 1));
                default:
                    return "#NAME?";
            }
        }
    }
}
