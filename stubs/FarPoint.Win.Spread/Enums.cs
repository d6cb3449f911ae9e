// Stands in for the enumerations of FarPoint Spread for Windows Forms (FarPoint.Win.Spread and
// FarPoint.Win.Spread.Model) that the client uses.
namespace FarPoint.Win.Spread
{
    /// <summary>
    /// Spread's enumerations have more members than these; OperationMode, for one, also offers row
    /// and multiple-selection modes.
    /// </summary>
    public enum CellHorizontalAlignment { General, Left, Center, Right }
    public enum CellVerticalAlignment { General, Center, Bottom }
    public enum SplitBoxPolicy { AsNeeded, Never }
    public enum ScrollBarPolicy { AsNeeded, Never }
    public enum ScrollBarTrackPolicy { Off, Both }
    public enum SelectionBlockOptions { None, Rows, Columns }
    public enum CursorType { Normal, ColumnHeader, ColumnResize, LockedCell, ActiveCell, TableCell }
    public enum TextTipPolicy { Off, Floating, Fixed }
    public enum OperationMode { Normal, SingleSelect, ReadOnly }
    public enum HeaderAutoText { Letters, Blank }
    public enum GridLineType { Flat, None }
    public enum PrintPageOrder { Auto, DownThenOver, OverThenDown }
    public enum PrintHeader { Show, Hide }
}

namespace FarPoint.Win.Spread.Model
{
    public enum ReferenceStyle { A1, R1C1 }
    public enum SelectionPolicy { Single }
    public enum SelectionUnit { Cell, Row }
    public enum SortIndicator { None, Ascending, Descending }
    public enum IncludeHeaders { None }
}
