// Stands in for the sheet model of FarPoint Spread for Windows Forms: SheetView with its rows,
// columns, cells, headers, spans, sorting, named styles, print settings and text export.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using FarPoint.Win.Spread.CellType;
using FarPoint.Win.Spread.Model;

namespace FarPoint.Win.Spread
{
    public class SheetView : ISupportInitialize, IDisposable
    {
        internal FpSpread m_owner;
        internal readonly List<Row> m_rows = new List<Row>();
        internal readonly List<Column> m_columns = new List<Column>();
        internal Row m_activeRow;
        internal int m_activeColumn;

        public SheetView()
        {
            Cells = new Cells(this, false);
            Columns = new Columns(this, false);
            Rows = new Rows(this);
            ColumnHeader = new ColumnHeader(this);
            RowHeader = new RowHeader();
            AlternatingRows = new AlternatingRows();
            PrintInfo = new PrintInfo();
        }

        public string SheetName { get; set; } = "Sheet1";
        public ReferenceStyle ReferenceStyle { get; set; }
        public bool AllowNoteEdit { get; set; }
        public bool AutoUpdateNotes { get; set; }
        public AlternatingRows AlternatingRows { get; }
        public ColumnHeader ColumnHeader { get; }
        public RowHeader RowHeader { get; }
        public Cells Cells { get; }
        public Columns Columns { get; }
        public Rows Rows { get; }
        public GridLine HorizontalGridLine { get; set; } = new GridLine(GridLineType.Flat);
        public OperationMode OperationMode { get; set; }
        public SelectionPolicy SelectionPolicy { get; set; }
        public SelectionUnit SelectionUnit { get; set; }
        public PrintInfo PrintInfo { get; }
        public bool Protect { get; set; } = true;

        public bool RowHeaderVisible
        {
            get { return RowHeader.Visible; }
            set { RowHeader.Visible = value; Changed(); }
        }

        public bool ColumnHeaderVisible
        {
            get { return ColumnHeader.Visible; }
            set { ColumnHeader.Visible = value; Changed(); }
        }

        private int m_frozenRowCount;
        public int FrozenRowCount
        {
            get { return m_frozenRowCount; }
            set { m_frozenRowCount = Math.Max(0, value); Changed(); }
        }

        public int RowCount
        {
            get { return m_rows.Count; }
            set
            {
                value = Math.Max(0, value);
                while (m_rows.Count < value) m_rows.Add(new Row(this));
                if (m_rows.Count > value)
                {
                    m_rows.RemoveRange(value, m_rows.Count - value);
                    if (m_activeRow != null && !m_rows.Contains(m_activeRow)) m_activeRow = null;
                }
                Changed();
            }
        }

        public int ColumnCount
        {
            get { return m_columns.Count; }
            set
            {
                value = Math.Max(0, value);
                while (m_columns.Count < value) m_columns.Add(new Column(this, m_columns.Count));
                if (m_columns.Count > value)
                {
                    m_columns.RemoveRange(value, m_columns.Count - value);
                    foreach (Row row in m_rows)
                        foreach (int c in row.m_cells.Keys.Where(k => k >= value).ToList()) row.m_cells.Remove(c);
                }
                Changed();
            }
        }

        public Row ActiveRow => m_activeRow;
        public int ActiveRowIndex => m_activeRow == null ? -1 : m_rows.IndexOf(m_activeRow);

        /// <summary>
        /// The clearSelection argument is ignored in this stub, which keeps no selected ranges to
        /// clear, whereas Spread clears the selection when it is true.
        /// </summary>
        public void SetActiveCell(int row, int column, bool clearSelection)
        {
            m_activeRow = row >= 0 && row < m_rows.Count ? m_rows[row] : null;
            m_activeColumn = column;
            if (m_owner != null && m_activeRow != null) m_owner.ShowRow(row);
            Changed();
        }

        public void Reset()
        {
            RowCount = 0;
            ColumnCount = 0;
            FrozenRowCount = 0;
        }

        public void RemoveRows(int row, int count)
        {
            count = Math.Min(count, m_rows.Count - row);
            if (row < 0 || count <= 0) return;
            m_rows.RemoveRange(row, count);
            if (m_activeRow != null && !m_rows.Contains(m_activeRow)) m_activeRow = null;
            ShiftFormulas(row, -count);
            Changed();
        }

        internal void InsertRows(int row, int count)
        {
            row = Math.Max(0, Math.Min(row, m_rows.Count));
            ShiftFormulas(row, count);
            for (int i = 0; i < count; i++) m_rows.Insert(row, new Row(this));
            Changed();
        }

        private void ShiftFormulas(int row, int count)
        {
            foreach (Row r in m_rows)
                foreach (CellData d in r.m_cells.Values)
                    if (d.Formula != null) d.Formula.ShiftRows(row, count);
        }

        // Spans of the sheet (row, column, column span, row span) are reset here; this stand-in
        // keeps no spans in headers, no cell controls, custom functions or names, row filters,
        // selection ranges (only the active cell) or shapes, so those clear calls have nothing to do.
        public void ClearSpanCells()
        {
            foreach (Row r in m_rows)
                foreach (CellData d in r.m_cells.Values) { d.ColumnSpan = 1; d.RowSpan = 1; }
            Changed();
        }
        public void ClearColumnHeaderSpanCells() { }
        public void ClearRowHeaderSpanCells() { }
        public void ClearControls() { }
        public void ClearCustomFunctions() { }
        public void ClearCustomNames() { }
        public void ClearRowFilter() { }
        public void ClearSelection() { }
        public void ClearShapes() { }

        #region Sorting

        /// <summary>Raises the spread's AutoSortingColumn event and, unless cancelled, sorts by the column with its indicator.</summary>
        public void AutoSortColumn(int column)
        {
            AutoSortColumn(column, column < 0 || column >= m_columns.Count || m_columns[column].SortIndicator != SortIndicator.Ascending);
        }

        public void AutoSortColumn(int column, bool ascending)
        {
            var e = new AutoSortingColumnEventArgs(this, column);
            if (m_owner != null) m_owner.RaiseAutoSortingColumn(e);
            if (!e.Cancel) SortRows(column, ascending, true);
        }

        public void SortRows(int column, bool ascending, bool showIndicator)
        {
            SortRows(0, m_rows.Count, new[] { new SortInfo(column, ascending) });
            if (showIndicator)
                foreach (Column c in m_columns)
                {
                    c.SortIndicator = c.Index != column ? SortIndicator.None : ascending ? SortIndicator.Ascending : SortIndicator.Descending;
                    c.ShowSortIndicator = c.Index == column;
                }
        }

        /// <summary>Stable sort of <paramref name="count"/> rows from <paramref name="row"/> on the keys in order; blanks go last.</summary>
        public void SortRows(int row, int count, SortInfo[] sortInfo)
        {
            count = Math.Min(count, m_rows.Count - row);
            if (row < 0 || count < 2 || sortInfo == null) return;
            var part = m_rows.GetRange(row, count).Select((r, i) => new { Row = r, Order = i }).ToList();
            part.Sort((a, b) =>
            {
                foreach (SortInfo key in sortInfo)
                {
                    if (key == null || key.m_index < 0 || key.m_index >= m_columns.Count) continue;
                    object va = a.Row.Value(key.m_index), vb = b.Row.Value(key.m_index);
                    bool blankA = IsBlank(va), blankB = IsBlank(vb);
                    if (blankA || blankB)
                    {
                        if (blankA != blankB) return blankA ? 1 : -1;
                        continue;
                    }
                    int result = CompareValues(va, vb);
                    if (result != 0) return key.m_ascending ? result : -result;
                }
                return a.Order.CompareTo(b.Order);
            });
            for (int i = 0; i < count; i++) m_rows[row + i] = part[i].Row;
            Changed();
        }

        private static bool IsBlank(object value)
        {
            return value == null || value is DBNull || (value is string && ((string)value).Length == 0);
        }

        internal static bool IsNumber(object value)
        {
            if (value == null) return false;
            switch (Type.GetTypeCode(value.GetType()))
            {
                case TypeCode.Boolean: case TypeCode.Byte: case TypeCode.SByte: case TypeCode.Int16:
                case TypeCode.UInt16: case TypeCode.Int32: case TypeCode.UInt32: case TypeCode.Int64:
                case TypeCode.UInt64: case TypeCode.Single: case TypeCode.Double: case TypeCode.Decimal:
                    return true;
                default:
                    return false;
            }
        }

        private static int CompareValues(object a, object b)
        {
            if (IsNumber(a) && IsNumber(b)) return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b));
            if (a is DateTime && b is DateTime) return ((DateTime)a).CompareTo((DateTime)b);
            if (IsNumber(a) != IsNumber(b)) return IsNumber(a) ? -1 : 1;
            return string.Compare(Convert.ToString(a, CultureInfo.CurrentCulture), Convert.ToString(b, CultureInfo.CurrentCulture), StringComparison.CurrentCultureIgnoreCase);
        }

        #endregion

        #region Sizes

        public float GetPreferredColumnWidth(int column, bool ignoreHeaders)
        {
            float width = 0;
            using (Graphics g = MeasureGraphics())
            {
                for (int r = 0; r < m_rows.Count; r++)
                {
                    CellData d = GetData(r, column, false);
                    if (d == null || d.ColumnSpan > 1) continue;
                    width = Math.Max(width, MeasureCell(g, r, column).Width);
                }
                if (!ignoreHeaders && ColumnHeader.Visible && m_columns[column].m_label != null)
                    width = Math.Max(width, g.MeasureString(m_columns[column].m_label, Font).Width + 12);
            }
            return width;
        }

        public int GetColumnWidth(int column)
        {
            return (int)Math.Round(m_columns[column].Width);
        }

        public void SetColumnWidth(int column, int width)
        {
            m_columns[column].Width = width;
        }

        public Size GetPreferredCellSize(int row, int column)
        {
            using (Graphics g = MeasureGraphics())
                return Size.Ceiling(MeasureCell(g, row, column));
        }

        private static readonly Bitmap s_measureBitmap = new Bitmap(1, 1);

        private static Graphics MeasureGraphics()
        {
            return Graphics.FromImage(s_measureBitmap);
        }

        private SizeF MeasureCell(Graphics g, int row, int column)
        {
            Cell cell = Cells[row, column];
            SizeF size = g.MeasureString(cell.Text, cell.Font ?? Font);
            return new SizeF(size.Width + 4, Math.Max(size.Height + 4, FpSpread.RowHeightFor(Font)));
        }

        internal Font Font => m_owner != null ? m_owner.Font : System.Windows.Forms.Control.DefaultFont;

        #endregion

        #region Text export

        public void SaveTextFile(string fileName, bool unformatted, IncludeHeaders includeHeaders,
                                 string rowDelimiter, string columnDelimiter, string cellDelimiter)
        {
            SaveTextFileRange(0, 0, RowCount, ColumnCount, fileName, unformatted, includeHeaders, rowDelimiter, columnDelimiter, cellDelimiter);
        }

        /// <summary>
        /// Writes the block of cells as delimited text: raw values when <paramref name="unformatted"/>,
        /// otherwise the text shown. Each field is wrapped in <paramref name="cellDelimiter"/>
        /// (doubled inside the field) and followed by <paramref name="columnDelimiter"/>, each row
        /// by <paramref name="rowDelimiter"/>.
        /// </summary>
        public void SaveTextFileRange(int row, int column, int rowCount, int columnCount, string fileName, bool unformatted,
                                      IncludeHeaders includeHeaders, string rowDelimiter, string columnDelimiter, string cellDelimiter)
        {
            var sb = new StringBuilder();
            int lastRow = Math.Min(row + rowCount, RowCount), lastColumn = Math.Min(column + columnCount, ColumnCount);
            for (int r = row; r < lastRow; r++)
            {
                for (int c = column; c < lastColumn; c++)
                {
                    if (c > column) sb.Append(columnDelimiter);
                    string field;
                    if (unformatted)
                    {
                        object value = GetValue(r, c);
                        field = value is string || value == null ? Cells[r, c].Text : Convert.ToString(value, CultureInfo.CurrentCulture);
                    }
                    else
                        field = Cells[r, c].Text;
                    if (!string.IsNullOrEmpty(cellDelimiter))
                        field = cellDelimiter + field.Replace(cellDelimiter, cellDelimiter + cellDelimiter) + cellDelimiter;
                    sb.Append(field);
                }
                sb.Append(rowDelimiter);
            }
            File.WriteAllText(fileName, sb.ToString(), new UTF8Encoding(true));
        }

        #endregion

        #region Cell data

        internal CellData GetData(int row, int column, bool create)
        {
            if (row < 0 || row >= m_rows.Count || column < 0 || column >= m_columns.Count)
            {
                // A cell outside the sheet holds nothing: what is written to it is dropped.
                return create ? new CellData() : null;
            }
            CellData d;
            if (!m_rows[row].m_cells.TryGetValue(column, out d) && create)
                m_rows[row].m_cells[column] = d = new CellData();
            return d;
        }

        /// <summary>The stored value, or the result of the cell's formula (Nothing for an error).</summary>
        internal object GetValue(int row, int column)
        {
            return row < 0 || row >= m_rows.Count || column < 0 || column >= m_columns.Count ? null : ValueOf(m_rows[row], column);
        }

        internal object ValueOf(Row row, int column)
        {
            CellData d;
            if (!row.m_cells.TryGetValue(column, out d)) return null;
            if (d.Formula == null) return d.Value;
            if (d.Evaluating) return null;
            d.Evaluating = true;
            try
            {
                object result = d.Formula.Evaluate(this);
                return result is string ? null : result;
            }
            finally { d.Evaluating = false; }
        }

        internal NamedStyle StyleOf(CellData d)
        {
            if (d == null || d.StyleName == null) return null;
            if (d.Style == null && m_owner != null) d.Style = m_owner.NamedStyles.Find(d.StyleName);
            return d.Style;
        }

        /// <summary>The cell whose span covers <paramref name="row"/>/<paramref name="column"/> (the cell itself when none does).</summary>
        internal void SpanAnchor(int row, int column, out int anchorRow, out int anchorColumn)
        {
            anchorRow = row; anchorColumn = column;
            foreach (Rectangle span in Spans())
                if (span.Contains(column, row))
                {
                    anchorRow = span.Y; anchorColumn = span.X;
                    return;
                }
        }

        /// <summary>Spanned blocks as rectangles (X column, Y row, Width column span, Height row span).</summary>
        internal List<Rectangle> Spans()
        {
            if (m_spans != null && m_spansVersion == m_version) return m_spans;
            var spans = new List<Rectangle>();
            for (int r = 0; r < m_rows.Count; r++)
                foreach (KeyValuePair<int, CellData> kv in m_rows[r].m_cells)
                    if (kv.Value.ColumnSpan > 1 || kv.Value.RowSpan > 1)
                        spans.Add(new Rectangle(kv.Key, r, kv.Value.ColumnSpan, kv.Value.RowSpan));
            m_spansVersion = m_version;
            return m_spans = spans;
        }

        private List<Rectangle> m_spans;
        private int m_version, m_spansVersion;

        internal void Changed()
        {
            m_version++;
            if (m_owner != null) m_owner.SheetChanged();
        }

        #endregion

        public void BeginInit() { }
        public void EndInit() { Changed(); }

        public void Dispose()
        {
            m_rows.Clear();
            m_owner = null;
        }
    }

    /// <summary>What one cell holds.</summary>
    internal sealed class CellData
    {
        internal object Value;
        internal Formula Formula;
        internal bool Evaluating;
        internal BaseCellType CellType;
        internal bool? Locked;
        internal Border Border;
        internal Color BackColor = Color.Empty, ForeColor = Color.Empty;
        internal Font Font;
        internal CellHorizontalAlignment? HorizontalAlignment;
        internal CellVerticalAlignment? VerticalAlignment;
        internal int ColumnSpan = 1, RowSpan = 1;
        internal object Tag;
        internal string StyleName;
        internal NamedStyle Style;
    }

    public class Row
    {
        private readonly SheetView m_sheet;
        internal readonly Dictionary<int, CellData> m_cells = new Dictionary<int, CellData>();
        private Color m_foreColor = Color.Empty;

        internal Row(SheetView sheet) { m_sheet = sheet; }

        public int Index => m_sheet.m_rows.IndexOf(this);

        public Color ForeColor
        {
            get { return m_foreColor; }
            set { m_foreColor = value; m_sheet.Changed(); }
        }

        internal object Value(int column)
        {
            return m_sheet.ValueOf(this, column);
        }
    }

    /// <summary>
    /// A column of the sheet. The column header hands out views of the same columns
    /// (<see cref="ColumnHeader.Columns"/>): these share label, width and sort indicator, and
    /// their HorizontalAlignment is the alignment of the header cell.
    /// </summary>
    public class Column
    {
        private readonly SheetView m_sheet;
        private readonly Column m_data;
        private readonly int m_index;
        internal string m_label;
        private float m_width = 60;
        private CellHorizontalAlignment m_alignment, m_headerAlignment;
        private SortIndicator m_sortIndicator;
        private bool m_showSortIndicator, m_visible = true;

        internal Column(SheetView sheet, int index) { m_sheet = sheet; m_index = index; }
        internal Column(Column data) : this(data.m_sheet, data.m_index) { m_data = data; }

        private Column Data => m_data ?? this;

        public int Index => m_index;
        public object Tag { get { return Data.m_tag; } set { Data.m_tag = value; } }
        private object m_tag;
        public bool Resizable { get; set; } = true;

        public string Label
        {
            get { return Data.m_label ?? Formula.ColumnLetters(m_index); }
            set { Data.m_label = value; Changed(); }
        }

        public float Width
        {
            get { return Data.m_width; }
            set { Data.m_width = Math.Max(0, value); Changed(); }
        }

        public bool Visible
        {
            get { return Data.m_visible; }
            set { Data.m_visible = value; Changed(); }
        }

        public CellHorizontalAlignment HorizontalAlignment
        {
            get { return m_data == null ? m_alignment : m_data.m_headerAlignment; }
            set { if (m_data == null) m_alignment = value; else m_data.m_headerAlignment = value; Changed(); }
        }

        internal CellHorizontalAlignment HeaderAlignment => Data.m_headerAlignment;

        public SortIndicator SortIndicator
        {
            get { return Data.m_sortIndicator; }
            set { Data.m_sortIndicator = value; Changed(); }
        }

        public bool ShowSortIndicator
        {
            get { return Data.m_showSortIndicator; }
            set { Data.m_showSortIndicator = value; Changed(); }
        }

        public float GetPreferredWidth()
        {
            return m_sheet.GetPreferredColumnWidth(m_index, false);
        }

        private void Changed()
        {
            if (m_sheet != null) m_sheet.Changed();
        }
    }

    public class Columns : IEnumerable
    {
        private readonly SheetView m_sheet;
        private readonly bool m_header;
        private readonly Dictionary<Column, Column> m_headerViews = new Dictionary<Column, Column>();

        internal Columns(SheetView sheet, bool header) { m_sheet = sheet; m_header = header; }

        public Column this[int index]
        {
            get
            {
                Column column = m_sheet.m_columns[index];
                if (!m_header) return column;
                Column view;
                if (!m_headerViews.TryGetValue(column, out view)) m_headerViews[column] = view = new Column(column);
                return view;
            }
        }

        public Column Get(int index) { return this[index]; }

        public int Count => m_sheet == null ? 0 : m_sheet.m_columns.Count;

        /// <summary>Default column settings (the row header's column).</summary>
        public Column Default { get; } = new Column(null, 0);

        public IEnumerator GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return this[i];
        }
    }

    public class Rows
    {
        private readonly SheetView m_sheet;

        internal Rows(SheetView sheet) { m_sheet = sheet; }

        public Row this[int index] => m_sheet.m_rows[index];
        public int Count => m_sheet.m_rows.Count;

        /// <summary>Inserts <paramref name="count"/> empty rows before <paramref name="row"/>.</summary>
        public void Add(int row, int count) { m_sheet.InsertRows(row, count); }
    }

    public class Cells
    {
        private readonly SheetView m_sheet;
        private readonly bool m_header;

        internal Cells(SheetView sheet, bool header) { m_sheet = sheet; m_header = header; }

        public Cell this[int row, int column] => this[row, column, row, column];

        public Cell this[int row, int column, int row2, int column2]
        {
            get
            {
                // Both row arguments and the end column are ignored in this stub, so every header
                // row of a column gives the same cell, bound to the column's label, whereas Spread
                // keeps a separate cell for each row of the column header.
                if (m_header) return new HeaderCell(m_sheet, column);
                return new Cell(m_sheet, row, column, row2, column2);
            }
        }

        public Cell Get(int row, int column) { return this[row, column]; }
    }

    /// <summary>One cell, or a block of cells when setting (getters read the first cell).</summary>
    public class Cell
    {
        private readonly SheetView m_sheet;
        private readonly int m_row, m_column, m_row2, m_column2;

        internal Cell(SheetView sheet, int row, int column, int row2, int column2)
        {
            m_sheet = sheet; m_row = row; m_column = column; m_row2 = row2; m_column2 = column2;
        }

        private CellData Data => m_sheet.GetData(m_row, m_column, false);
        private NamedStyle Style => m_sheet.StyleOf(Data);

        private void Set(Action<CellData> action)
        {
            for (int r = m_row; r <= m_row2; r++)
                for (int c = m_column; c <= m_column2; c++)
                    action(m_sheet.GetData(r, c, true));
            m_sheet.Changed();
        }

        public Row Row => m_sheet.m_rows[m_row];
        public Column Column => m_sheet.m_columns[m_column];

        public BaseCellType CellType
        {
            get { return Data?.CellType ?? Style?.CellType; }
            set { Set(d => d.CellType = value); }
        }

        public bool Locked
        {
            get { return Data?.Locked ?? Style?.m_locked ?? false; }
            set { Set(d => d.Locked = value); }
        }

        public Border Border
        {
            get { return Data?.Border ?? Style?.Border; }
            set { Set(d => d.Border = value); }
        }

        public Color BackColor
        {
            get { Color c = Data?.BackColor ?? Color.Empty; return c.IsEmpty && Style != null ? Style.BackColor : c; }
            set { Set(d => d.BackColor = value); }
        }

        public Color ForeColor
        {
            get { return Data?.ForeColor ?? Color.Empty; }
            set { Set(d => d.ForeColor = value); }
        }

        public Font Font
        {
            get { return Data?.Font; }
            set { Set(d => d.Font = value); }
        }

        public CellHorizontalAlignment HorizontalAlignment
        {
            get { return Data?.HorizontalAlignment ?? Style?.m_horizontalAlignment ?? Column.HorizontalAlignment; }
            set { Set(d => d.HorizontalAlignment = value); }
        }

        public CellVerticalAlignment VerticalAlignment
        {
            get { return Data?.VerticalAlignment ?? Style?.m_verticalAlignment ?? CellVerticalAlignment.General; }
            set { Set(d => d.VerticalAlignment = value); }
        }

        public int ColumnSpan
        {
            get { return Data?.ColumnSpan ?? 1; }
            set { Set(d => d.ColumnSpan = Math.Max(1, value)); }
        }

        public int RowSpan
        {
            get { return Data?.RowSpan ?? 1; }
            set { Set(d => d.RowSpan = Math.Max(1, value)); }
        }

        public object Tag
        {
            get { return Data?.Tag; }
            set { Set(d => d.Tag = value); }
        }

        public string StyleName
        {
            get { return Data?.StyleName; }
            set { Set(d => { d.StyleName = value; d.Style = null; }); }
        }

        public virtual object Value
        {
            get { return m_sheet.GetValue(m_row, m_column); }
            set { Set(d => { d.Formula = null; d.Value = value; }); }
        }

        /// <summary>The value as the cell type shows it; setting it parses the text through the cell type.</summary>
        public virtual string Text
        {
            get
            {
                CellData d = Data;
                if (d == null) return string.Empty;
                object value = d.Formula != null ? d.Formula.Evaluate(m_sheet) : d.Value;
                if (d.Formula != null && value is string) return (string)value;
                BaseCellType type = CellType;
                if (type != null) return type.Format(value);
                return Convert.ToString(value, CultureInfo.CurrentCulture) ?? string.Empty;
            }
            set
            {
                BaseCellType type = CellType;
                Set(d => { d.Formula = null; d.Value = type != null ? type.Parse(value) : value; });
            }
        }

        /// <summary>An A1 formula such as "AVERAGE(B4:B11)"; AVERAGE, MAX, MIN and STDEV are computed.</summary>
        public string Formula
        {
            get { return Data?.Formula?.ToText(0) ?? string.Empty; }
            set { Set(d => { d.Value = null; d.Formula = string.IsNullOrEmpty(value) ? null : Spread.Formula.Parse(value); }); }
        }
    }

    /// <summary>A cell of the column header: its value is the column's label.</summary>
    internal sealed class HeaderCell : Cell
    {
        private readonly Column m_column;

        internal HeaderCell(SheetView sheet, int column) : base(sheet, -1, column, -1, column)
        {
            m_column = sheet.m_columns[column];
        }

        public override object Value
        {
            get { return m_column.Label; }
            set { m_column.Label = Convert.ToString(value, CultureInfo.CurrentCulture); }
        }

        public override string Text
        {
            get { return m_column.Label; }
            set { m_column.Label = value; }
        }
    }

    public class ColumnHeader
    {
        internal ColumnHeader(SheetView sheet)
        {
            Columns = new Columns(sheet, true);
            Cells = new Cells(sheet, true);
        }

        public HeaderAutoText AutoText { get; set; }
        public bool Visible { get; set; } = true;
        public Columns Columns { get; }
        public Cells Cells { get; }
    }

    public class RowHeader
    {
        public bool Visible { get; set; } = true;
        /// <summary>
        /// These columns belong to no sheet, so Count is always 0 in this stub, whereas Spread's
        /// row header has one column by default.
        /// </summary>
        public Columns Columns { get; } = new Columns(null, false);
    }

    public class AlternatingRows
    {
        internal readonly List<AlternatingRow> m_rows = new List<AlternatingRow>();

        public AlternatingRow Get(int index)
        {
            while (m_rows.Count <= index) m_rows.Add(new AlternatingRow());
            return m_rows[index];
        }
    }

    public class AlternatingRow
    {
        public Color BackColor { get; set; } = Color.Empty;
    }

    public class GridLine
    {
        internal readonly GridLineType m_type;

        public GridLine(GridLineType type) { m_type = type; }
    }

    public class SortInfo
    {
        internal readonly int m_index;
        internal readonly bool m_ascending;

        public SortInfo(int index, bool ascending) { m_index = index; m_ascending = ascending; }
    }

    public class NamedStyle
    {
        internal CellHorizontalAlignment? m_horizontalAlignment;
        internal CellVerticalAlignment? m_verticalAlignment;
        internal bool? m_locked;

        public NamedStyle(string name) { Name = name; }

        internal string Name { get; }
        public BaseCellType CellType { get; set; }
        public Color BackColor { get; set; } = Color.Empty;
        public Border Border { get; set; }
        public CellHorizontalAlignment HorizontalAlignment { get { return m_horizontalAlignment ?? CellHorizontalAlignment.General; } set { m_horizontalAlignment = value; } }
        public CellVerticalAlignment VerticalAlignment { get { return m_verticalAlignment ?? CellVerticalAlignment.General; } set { m_verticalAlignment = value; } }
        public bool Locked { get { return m_locked ?? false; } set { m_locked = value; } }
    }

    public class NamedStyleCollection
    {
        private readonly List<NamedStyle> m_styles = new List<NamedStyle>();

        public NamedStyle Find(string name)
        {
            return m_styles.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        public void Add(NamedStyle style) { m_styles.Add(style); }
    }

    public class PrintInfo
    {
        public PrintPageOrder PageOrder { get; set; }
        public PrintHeader ShowColumnHeader { get; set; }
        public PrintHeader ShowRowHeader { get; set; }
        public bool ShowGrid { get; set; } = true;
        public bool UseMax { get; set; } = true;
        public string Footer { get; set; } = string.Empty;
    }

    public class CellClickEventArgs : EventArgs
    {
        internal CellClickEventArgs(int row, int column, bool columnHeader, bool rowHeader)
        {
            Row = row; Column = column; ColumnHeader = columnHeader; RowHeader = rowHeader;
        }

        public int Row { get; }
        public int Column { get; }
        public bool ColumnHeader { get; }
        public bool RowHeader { get; }
    }

    public class AutoSortingColumnEventArgs : CancelEventArgs
    {
        internal AutoSortingColumnEventArgs(SheetView sheet, int column) { Sheet = sheet; Column = column; }

        public SheetView Sheet { get; }
        public int Column { get; }
    }
}
