// Stand-in for FarPoint Spread, the commercial grid control that Lista uses and that no registry
// serves. It holds only the members Lista's files use: a sheet of cells with the text, number,
// combo box and check box cell types, shown and edited as a grid (a DataGridView), and OpenExcel
// and SaveExcel, which hand on to NPOI for .xls files.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using FarPoint.Win.Spread.CellType;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;

namespace FarPoint.Excel
{
    /// <summary>
    /// Keeps each sheet's cells in dictionaries and shows the first sheet added to Sheets in a
    /// DataGridView. A cell's value change updates only that grid cell, while a layout change
    /// rebuilds the whole grid, and between BeginInit and EndInit the rebuild waits for EndInit.
    /// Edits made in the grid are written back into the cells without raising another change.
    /// OpenExcel and SaveExcel copy that first sheet from and to a file through NPOI.
    /// </summary>
    [Flags]
    public enum ExcelSaveFlags { NoFlags = 0 }
}

namespace FarPoint.Win
{
    public enum ButtonAlign { Left, Right }

    public enum ComplexBorderSideStyle { None = 0 }

    public class ComplexBorderSide
    {
        public ComplexBorderSide(ComplexBorderSideStyle style) { Style = style; }

        public ComplexBorderSideStyle Style { get; }
    }

    public class ComplexBorder
    {
        public ComplexBorder(ComplexBorderSide left, ComplexBorderSide top, ComplexBorderSide right, ComplexBorderSide bottom, ComplexBorderSide diagonal, bool diagonalUp, bool diagonalDown)
        {
            Sides = new[] { left, top, right, bottom, diagonal };
        }

        public ComplexBorderSide[] Sides { get; }
    }
}

namespace FarPoint.Win.Spread.Model
{
    public enum ReferenceStyle { A1, R1C1 }
}

namespace FarPoint.Win.Spread.CellType
{
    public abstract class BaseCellType
    {
        public bool AllowEditorVerticalAlign { get; set; }
    }

    public class TextCellType : BaseCellType
    {
        public int MaxLength { get; set; }
    }

    public class NumberCellType : BaseCellType
    {
        /// <summary>
        /// Rebuild has no branch for NumberCellType, so a number cell is plain text here with no
        /// decimal places or range check, unlike Spread, which limits what can be entered.
        /// </summary>
        public int DecimalPlaces { get; set; }
        public double MaximumValue { get; set; }
        public double MinimumValue { get; set; }
    }

    public class ComboBoxCellType : BaseCellType
    {
        public string[] Items { get; set; } = new string[0];
        /// <summary>
        /// ButtonAlign is stored but never read, so the drop-down button keeps the DataGridView's
        /// place.
        /// </summary>
        public ButtonAlign ButtonAlign { get; set; }
    }

    public class CheckBoxCellType : BaseCellType
    {
    }
}

namespace FarPoint.Win.Spread
{
    public enum TabStripPolicy { AsNeeded, Always, Never }

    public enum ScrollBarPolicy { AsNeeded, Always, Never }

    public enum CellHorizontalAlignment { General, Left, Center, Right }

    public enum CellVerticalAlignment { General, Top, Center, Bottom }

    public enum HeaderAutoText { Blank, Numbers, Letters }

    public class Cell
    {
        private readonly SheetView sheet;
        private readonly int row, column;
        private object value;
        private BaseCellType cellType;
        private bool locked;
        private Color backColor = Color.Empty;

        internal Cell(SheetView sheet, int row, int column)
        {
            this.sheet = sheet;
            this.row = row;
            this.column = column;
        }

        public object Value
        {
            get { return value; }
            set { this.value = value; sheet.Changed(row, column); }
        }

        public BaseCellType CellType
        {
            get { return cellType; }
            set { cellType = value; sheet.Changed(-1, -1); }
        }

        public bool Locked
        {
            get { return locked; }
            set { locked = value; sheet.Changed(-1, -1); }
        }

        public Color BackColor
        {
            get { return backColor; }
            set { backColor = value; sheet.Changed(-1, -1); }
        }

        /// <summary>
        /// Font and Border are only stored and never drawn here, unlike Spread.
        /// </summary>
        public Font Font { get; set; }

        public ComplexBorder Border { get; set; }

        internal void SetFromGrid(object newValue) { value = newValue; }
    }

    public class Cells
    {
        private readonly SheetView sheet;
        internal readonly Dictionary<(int, int), Cell> All = new Dictionary<(int, int), Cell>();

        internal Cells(SheetView sheet) { this.sheet = sheet; }

        public Cell Get(int row, int column)
        {
            if (!All.TryGetValue((row, column), out Cell cell))
            {
                cell = new Cell(sheet, row, column);
                All[(row, column)] = cell;
            }
            return cell;
        }

        public Cell this[int row, int column] => Get(row, column);
    }

    public class Column
    {
        public float Width { get; set; } = 80;
        public bool Resizable { get; set; } = true;
    }

    public class Columns
    {
        private readonly Dictionary<int, Column> columns = new Dictionary<int, Column>();

        public Column Default { get; } = new Column();

        public Column Get(int column)
        {
            if (!columns.TryGetValue(column, out Column c))
                columns[column] = c = new Column();
            return c;
        }
    }

    public class Header
    {
        public bool Visible { get; set; } = true;
        public HeaderAutoText AutoText { get; set; }
        public Columns Columns { get; } = new Columns();
    }

    public class StyleInfo
    {
        public CellHorizontalAlignment HorizontalAlignment { get; set; }
        public CellVerticalAlignment VerticalAlignment { get; set; }
        public Color NoteIndicatorColor { get; set; }
        public string Parent { get; set; }
    }

    public class SheetView : ISupportInitialize
    {
        private int rowCount = 500, columnCount = 20;

        internal event Action<int, int> CellChanged;

        public SheetView() { Reset(); }

        public Cells Cells { get; private set; }
        public Columns Columns { get; private set; }
        public Header RowHeader { get; private set; }
        public Header ColumnHeader { get; private set; }
        /// <summary>
        /// These styles are only stored; nothing in the grid reads them.
        /// </summary>
        public StyleInfo ColumnFooterSheetCornerStyle { get; } = new StyleInfo();
        public StyleInfo FilterBarHeaderStyle { get; } = new StyleInfo();
        public string SheetName { get; set; } = "Sheet1";
        public Model.ReferenceStyle ReferenceStyle { get; set; }
        public int StartingRowNumber { get; set; } = 1;
        public int FrozenRowCount { get; set; }

        public int RowCount
        {
            get { return rowCount; }
            set { rowCount = value; Changed(-1, -1); }
        }

        public int ColumnCount
        {
            get { return columnCount; }
            set { columnCount = value; Changed(-1, -1); }
        }

        /// <summary>Empties the sheet.</summary>
        public void Reset()
        {
            Cells = new Cells(this);
            Columns = new Columns();
            RowHeader = new Header();
            ColumnHeader = new Header();
            Changed(-1, -1);
        }

        /// <summary>A cell's value changed, or with -1 the sheet's layout.</summary>
        internal void Changed(int row, int column) { CellChanged?.Invoke(row, column); }

        public void BeginInit() { }

        public void EndInit() { }
    }

    public class SheetViewCollection
    {
        private readonly List<SheetView> sheets = new List<SheetView>();
        private readonly FpSpread owner;

        internal SheetViewCollection(FpSpread owner) { this.owner = owner; }

        public SheetView this[int index] => sheets[index];

        public int Count => sheets.Count;

        public void AddRange(SheetView[] views)
        {
            sheets.AddRange(views);
            // Only the first sheet is ever shown, and there is no tab strip to switch to others.
            owner.Show(sheets[0]);
        }
    }

    /// <summary>The grid: the first sheet shown and edited in a DataGridView.</summary>
    public class FpSpread : Control, ISupportInitialize
    {
        private readonly DataGridView grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false };
        private SheetView shown;
        private bool initializing, updating, stale;

        public FpSpread()
        {
            Sheets = new SheetViewCollection(this);
            Controls.Add(grid);
            grid.DataError += (sender, e) => e.ThrowException = false;
            grid.CellValueChanged += (sender, e) =>
            {
                if (!updating && e.RowIndex >= 0 && e.ColumnIndex >= 0)
                    shown.Cells.Get(e.RowIndex, e.ColumnIndex).SetFromGrid(grid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value);
            };
            grid.CurrentCellDirtyStateChanged += (sender, e) =>
            {
                if (grid.CurrentCell is DataGridViewCheckBoxCell)
                    grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
            };
        }

        public SheetViewCollection Sheets { get; }
        /// <summary>
        /// TabStripPolicy, AllowUserZoom and EditModeReplace are only stored and change nothing in
        /// the grid, unlike Spread.
        /// </summary>
        public TabStripPolicy TabStripPolicy { get; set; }
        public bool AllowUserZoom { get; set; }
        public bool EditModeReplace { get; set; }

        public ScrollBarPolicy HorizontalScrollBarPolicy
        {
            // AsNeeded reads back as Always here, and setting AsNeeded turns the bar on like
            // Always, since the DataGridView decides on its own when a bar is needed.
            get { return grid.ScrollBars.HasFlag(ScrollBars.Horizontal) ? ScrollBarPolicy.Always : ScrollBarPolicy.Never; }
            set { grid.ScrollBars = value == ScrollBarPolicy.Never ? grid.ScrollBars & ~ScrollBars.Horizontal : grid.ScrollBars | ScrollBars.Horizontal; }
        }

        public ScrollBarPolicy VerticalScrollBarPolicy
        {
            get { return grid.ScrollBars.HasFlag(ScrollBars.Vertical) ? ScrollBarPolicy.Always : ScrollBarPolicy.Never; }
            set { grid.ScrollBars = value == ScrollBarPolicy.Never ? grid.ScrollBars & ~ScrollBars.Vertical : grid.ScrollBars | ScrollBars.Vertical; }
        }

        /// <summary>
        /// Empty here, so the grid never scrolls to the given row, unlike Spread.
        /// </summary>
        public void SetViewportTopRow(int rowViewportIndex, int columnViewportIndex, int row) { }

        /// <summary>
        /// Empty here, so the active viewport does not change.
        /// </summary>
        public void SetActiveViewport(int rowViewportIndex, int columnViewportIndex, int activeViewport) { }

        public void BeginInit() { initializing = true; }

        public void EndInit()
        {
            initializing = false;
            if (stale)
                Rebuild();
        }

        internal void Show(SheetView sheet)
        {
            shown = sheet;
            sheet.CellChanged += (row, column) =>
            {
                if (row < 0 || initializing || stale)
                {
                    stale = true;
                    if (!initializing)
                        Rebuild();
                }
                else if (row < grid.RowCount && column < grid.ColumnCount)
                {
                    ShowValue(row, column);
                }
            };
            Rebuild();
        }

        private void ShowValue(int row, int column)
        {
            object value = shown.Cells.Get(row, column).Value;
            DataGridViewCell cell = grid.Rows[row].Cells[column];
            updating = true;
            if (cell is DataGridViewCheckBoxCell)
                cell.Value = value is bool b ? b : value != null && value.ToString() != "" && !bool.FalseString.Equals(value.ToString(), StringComparison.OrdinalIgnoreCase);
            else
                cell.Value = value == null || value.ToString() == "" ? null : value.ToString();
            updating = false;
        }

        /// <summary>Lays the grid out anew from the sheet: columns, rows, cell types and values.</summary>
        private void Rebuild()
        {
            stale = false;
            grid.Columns.Clear();
            grid.ColumnHeadersVisible = shown.ColumnHeader.Visible;
            grid.RowHeadersVisible = shown.RowHeader.Visible;
            for (int c = 0; c < shown.ColumnCount; c++)
                grid.Columns.Add(new DataGridViewTextBoxColumn { Width = (int)shown.Columns.Get(c).Width, SortMode = DataGridViewColumnSortMode.NotSortable });
            grid.RowCount = shown.ColumnCount > 0 ? shown.RowCount : 0;
            foreach (var entry in shown.Cells.All)
            {
                (int row, int column) = entry.Key;
                if (row >= grid.RowCount || column >= grid.ColumnCount)
                    continue;
                Cell model = entry.Value;
                if (model.CellType is CheckBoxCellType)
                    grid.Rows[row].Cells[column] = new DataGridViewCheckBoxCell();
                else if (model.CellType is ComboBoxCellType combo)
                {
                    var cell = new DataGridViewComboBoxCell();
                    cell.Items.AddRange(combo.Items);
                    grid.Rows[row].Cells[column] = cell;
                }
                else if (model.CellType is TextCellType text)
                    grid.Rows[row].Cells[column] = new DataGridViewTextBoxCell { MaxInputLength = text.MaxLength > 0 ? text.MaxLength : 32767 };
                grid.Rows[row].Cells[column].ReadOnly = model.Locked;
                if (!model.BackColor.IsEmpty)
                    grid.Rows[row].Cells[column].Style.BackColor = model.BackColor;
                ShowValue(row, column);
            }
            for (int r = 0; r < grid.RowCount; r++)
                grid.Rows[r].HeaderCell.Value = (r + shown.StartingRowNumber).ToString();
        }

        /// <summary>Reads the first sheet of an Excel file into the first sheet's cells.</summary>
        public bool OpenExcel(string fileName)
        {
            IWorkbook book;
            using (var stream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
                book = WorkbookFactory.Create(stream);
            ISheet source = book.GetSheetAt(0);
            SheetView sheet = Sheets[0];
            sheet.Reset();
            int columns = 0;
            for (int r = 0; r <= source.LastRowNum; r++)
            {
                IRow row = source.GetRow(r);
                if (row == null)
                    continue;
                columns = Math.Max(columns, row.LastCellNum);
                foreach (ICell cell in row.Cells)
                {
                    NPOI.SS.UserModel.CellType type = cell.CellType == NPOI.SS.UserModel.CellType.Formula ? cell.CachedFormulaResultType : cell.CellType;
                    object value = type == NPOI.SS.UserModel.CellType.Numeric ? cell.NumericCellValue
                        : type == NPOI.SS.UserModel.CellType.Boolean ? cell.BooleanCellValue
                        : type == NPOI.SS.UserModel.CellType.String ? cell.StringCellValue : (object)null;
                    sheet.Cells.Get(r, cell.ColumnIndex).Value = value;
                }
            }
            sheet.RowCount = source.LastRowNum + 1;
            sheet.ColumnCount = columns;
            sheet.SheetName = source.SheetName;
            return true;
        }

        /// <summary>Writes the first sheet's cells to an .xls file; an unchecked check box as empty text.</summary>
        public bool SaveExcel(string fileName, FarPoint.Excel.ExcelSaveFlags flags)
        {
            // The flags argument is ignored, and the file is always written in the HSSF .xls
            // format whatever its name.
            SheetView sheet = Sheets[0];
            var book = new HSSFWorkbook();
            ISheet target = book.CreateSheet(sheet.SheetName);
            for (int r = 0; r < sheet.RowCount; r++)
            {
                IRow row = target.CreateRow(r);
                for (int c = 0; c < sheet.ColumnCount; c++)
                {
                    object value = sheet.Cells.Get(r, c).Value;
                    if (value is bool b)
                    {
                        if (b)
                            row.CreateCell(c).SetCellValue(true);
                        else
                            row.CreateCell(c).SetCellValue("");
                    }
                    else if (value is double d)
                        row.CreateCell(c).SetCellValue(d);
                    else if (value != null)
                        row.CreateCell(c).SetCellValue(value.ToString());
                }
            }
            using (var stream = new FileStream(fileName, FileMode.Create))
                book.Write(stream);
            return true;
        }
    }
}
