// Stand-in for the ComponentOne FlexGrid control (C1.Win.C1FlexGrid), a third-party grid that can't be
// had here, with only the members 009 (sollaVan_MasterMente) and 010 (sollaVan_uke_Checker) use, over
// a WinForms DataGridView. The grid keeps its own cells, as the callers index them: rows and columns
// count the fixed ones, row 0 is the fixed heading row (shown as the column headers), a fixed column
// is shown as the row headers. Binding (DataSource, SetDataBinding) copies a table in: its column
// names in the fixed row, its rows below. LoadGrid reads the first sheet of a workbook with
// ExcelDataReader: the sheet's rows from row 0, its columns after the fixed columns, empty cells null.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Windows.Forms;
using ExcelDataReader;

namespace C1.Win.C1FlexGrid
{
    public enum SelectionModeEnum { Default, Row, ListBox }
    public enum AllowResizingEnum { None, Columns, Rows, Both }
    public enum FileFormatEnum { Excel }
    [Flags] public enum FileFlags { None = 0 }

    namespace Util.BaseControls
    {
        public enum BorderStyleEnum { None, Light3D }
    }

    public class C1FlexGrid : DataGridView
    {
        internal readonly List<object[]> _cells = new List<object[]>();
        internal int _cols;
        internal int _fixedRows = 1;
        internal int _fixedCols = 1;
        int _defaultWidth = -1;
        object _dataSource;
        bool _allowEditing = true;
        bool _autoResize;
        SelectionModeEnum _selectionMode;
        AllowResizingEnum _allowResizing;
        Util.BaseControls.BorderStyleEnum _borderStyle;

        public C1FlexGrid()
        {
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            Rows = new RowCollection(this);
            Cols = new ColumnCollection(this);
            _cells.Add(new object[0]);
            BorderStyle = Util.BaseControls.BorderStyleEnum.Light3D;
            AllowResizing = AllowResizingEnum.Columns;
            CellValueChanged += (s, e) =>
            {
                if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
                    _cells[e.RowIndex + _fixedRows][e.ColumnIndex + _fixedCols] = base.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            };
            Apply();
        }

        public new RowCollection Rows { get; private set; }
        public ColumnCollection Cols { get; private set; }

        /// <summary>The cell at (row, col), both counting the fixed rows and columns.</summary>
        public object this[int row, int col]
        {
            get
            {
                if (row < 0 || row >= _cells.Count || col < 0 || col >= _cols) throw new IndexOutOfRangeException("Row or column out of range.");
                return _cells[row][col];
            }
        }

        /// <summary>A DataTable; null unbinds.</summary>
        public new object DataSource
        {
            get { return _dataSource; }
            set { SetDataBinding(value, null); }
        }

        public void SetDataBinding(object dataSource, string dataMember)
        {
            _dataSource = dataSource;
            DataTable table = null;
            if (dataSource is DataSet)
            {
                table = ((DataSet)dataSource).Tables[dataMember];
                if (table == null) throw new ArgumentException("Cannot find the table " + dataMember + ".");
            }
            else if (dataSource is DataTable) table = (DataTable)dataSource;
            else if (dataSource != null) throw new ArgumentException("The data source must be a DataTable or DataSet.");

            _cells.Clear();
            if (table == null)
            {
                for (int r = 0; r < _fixedRows; r++) _cells.Add(new object[_cols]);
            }
            else
            {
                _cols = _fixedCols + table.Columns.Count;
                for (int r = 0; r < _fixedRows; r++) _cells.Add(new object[_cols]);
                if (_fixedRows > 0)
                    for (int c = 0; c < table.Columns.Count; c++) _cells[0][_fixedCols + c] = table.Columns[c].ColumnName;
                foreach (DataRow dr in table.Rows)
                {
                    if (dr.RowState == DataRowState.Deleted) continue;
                    object[] row = new object[_cols];
                    Array.Copy(dr.ItemArray, 0, row, _fixedCols, table.Columns.Count);
                    _cells.Add(row);
                }
            }
            Apply();
        }

        /// <summary>The names of the sheets of a workbook, in order.</summary>
        public string[] LoadExcelSheetNames(string fileName)
        {
            List<string> names = new List<string>();
            using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (IExcelDataReader r = ExcelReaderFactory.CreateReader(fs))
            {
                do names.Add(r.Name); while (r.NextResult());
            }
            return names.ToArray();
        }

        /// <summary>Loads the first sheet of a workbook: its rows from row 0, its columns after the
        /// fixed columns. The grid is unbound afterwards.</summary>
        public void LoadGrid(string fileName, FileFormatEnum format, FileFlags flags)
        {
            List<object[]> rows = new List<object[]>();
            int width = 0;
            using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (IExcelDataReader r = ExcelReaderFactory.CreateReader(fs))
            {
                while (r.Read())
                {
                    object[] row = new object[r.FieldCount];
                    for (int c = 0; c < row.Length; c++)
                    {
                        row[c] = r.GetValue(c);
                        if (row[c] is string && (string)row[c] == "") row[c] = null;
                    }
                    rows.Add(row);
                }
            }
            // The used range ends at the last row and column that hold a value.
            int height = rows.FindLastIndex(x => Array.Exists(x, v => v != null)) + 1;
            for (int i = 0; i < height; i++) width = Math.Max(width, Array.FindLastIndex(rows[i], v => v != null) + 1);

            _dataSource = null;
            _cols = _fixedCols + width;
            _cells.Clear();
            for (int i = 0; i < Math.Max(height, _fixedRows); i++)
            {
                object[] row = new object[_cols];
                if (i < height) Array.Copy(rows[i], 0, row, _fixedCols, Math.Min(width, rows[i].Length));
                _cells.Add(row);
            }
            Apply();
        }

        /// <summary>The current row (counting the fixed rows); -1 when there is none.</summary>
        public int Row
        {
            get { return CurrentCell == null ? -1 : CurrentCell.RowIndex + _fixedRows; }
            set
            {
                int i = value - _fixedRows;
                if (i < 0 || i >= base.Rows.Count || ColumnCount == 0)
                {
                    CurrentCell = null;
                    return;
                }
                CurrentCell = base.Rows[i].Cells[Math.Max(FirstDisplayedScrollingColumnIndex, 0)];
                base.Rows[i].Selected = true;
            }
        }

        /// <summary>"count,fixed,…,width,Columns:…": the column count, the fixed columns and the
        /// default width.</summary>
        public string ColumnInfo
        {
            get { return _cols + "," + _fixedCols + ",0,0,0," + _defaultWidth + ",Columns:"; }
            set
            {
                string[] f = (value ?? "").Split(',');
                int n;
                if (f.Length > 1 && int.TryParse(f[1], out n)) _fixedCols = n;
                if (f.Length > 5 && int.TryParse(f[5], out n)) _defaultWidth = n;
                if (f.Length > 0 && int.TryParse(f[0], out n)) Cols.Count = n;
                else Apply();
            }
        }

        public bool AllowEditing
        {
            get { return _allowEditing; }
            set { _allowEditing = value; ReadOnly = !value; }
        }

        /// <summary>Fit the columns to their contents whenever data comes in.</summary>
        public bool AutoResize
        {
            get { return _autoResize; }
            set { _autoResize = value; Apply(); }
        }

        public new SelectionModeEnum SelectionMode
        {
            get { return _selectionMode; }
            set
            {
                _selectionMode = value;
                base.SelectionMode = value == SelectionModeEnum.Default ? DataGridViewSelectionMode.CellSelect : DataGridViewSelectionMode.FullRowSelect;
                MultiSelect = value != SelectionModeEnum.Row;
            }
        }

        public AllowResizingEnum AllowResizing
        {
            get { return _allowResizing; }
            set
            {
                _allowResizing = value;
                AllowUserToResizeColumns = value == AllowResizingEnum.Columns || value == AllowResizingEnum.Both;
                AllowUserToResizeRows = value == AllowResizingEnum.Rows || value == AllowResizingEnum.Both;
            }
        }

        public new Util.BaseControls.BorderStyleEnum BorderStyle
        {
            get { return _borderStyle; }
            set
            {
                _borderStyle = value;
                base.BorderStyle = value == Util.BaseControls.BorderStyleEnum.None ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.Fixed3D;
            }
        }

        /// <summary>The grid's style sheet as the designer saved it; kept, not interpreted.</summary>
        public string StyleInfo { get; set; }

        internal void Reshape(int rows, int cols)
        {
            if (cols != _cols)
            {
                for (int r = 0; r < _cells.Count; r++)
                {
                    object[] row = _cells[r];
                    Array.Resize(ref row, cols);
                    _cells[r] = row;
                }
                _cols = cols;
            }
            while (_cells.Count > rows) _cells.RemoveAt(_cells.Count - 1);
            while (_cells.Count < rows) _cells.Add(new object[_cols]);
            Apply();
        }

        /// <summary>Shows the cells: the fixed row as the column headers, the fixed column as the
        /// row headers, the rest as the grid's rows.</summary>
        internal void Apply()
        {
            base.Rows.Clear();
            int shown = Math.Max(_cols - _fixedCols, 0);
            ColumnCount = shown;
            ColumnHeadersVisible = _fixedRows > 0 && _cells.Count > 0;
            RowHeadersVisible = _fixedCols > 0;
            for (int c = 0; c < shown; c++)
            {
                DataGridViewColumn col = Columns[c];
                col.SortMode = DataGridViewColumnSortMode.NotSortable;
                col.HeaderText = _fixedRows > 0 && _cells.Count > 0 ? Convert.ToString(_cells[0][_fixedCols + c]) : "";
                if (_defaultWidth > 0) col.Width = _defaultWidth;
            }
            for (int r = _fixedRows; r < _cells.Count; r++)
            {
                object[] values = new object[shown];
                Array.Copy(_cells[r], _fixedCols, values, 0, shown);
                int i = base.Rows.Add(values);
                if (_fixedCols > 0) base.Rows[i].HeaderCell.Value = Convert.ToString(_cells[r][0]);
            }
            if (_autoResize && shown > 0) AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
        }

        internal DataGridViewRowCollection BaseRows { get { return base.Rows; } }
    }

    public class RowCollection
    {
        readonly C1FlexGrid _g;
        internal RowCollection(C1FlexGrid g) { _g = g; }

        /// <summary>All rows, the fixed ones included.</summary>
        public int Count
        {
            get { return _g._cells.Count; }
            set { _g.Reshape(Math.Max(value, 0), _g._cols); }
        }

        /// <summary>The height of the rows.</summary>
        public int DefaultSize
        {
            get { return _g.RowTemplate.Height; }
            set { _g.RowTemplate.Height = value; _g.Apply(); }
        }

        public Row this[int index]
        {
            get
            {
                if (index < 0 || index >= Count) throw new IndexOutOfRangeException("Row out of range.");
                return new Row(_g, index);
            }
        }
    }

    public class Row
    {
        readonly C1FlexGrid _g;
        readonly int _index;
        internal Row(C1FlexGrid g, int index) { _g = g; _index = index; }

        /// <summary>Whether the row is selected; the fixed rows never are.</summary>
        public bool Selected
        {
            get { return _index >= _g._fixedRows && _g.BaseRows[_index - _g._fixedRows].Selected; }
        }
    }

    public class ColumnCollection
    {
        readonly C1FlexGrid _g;
        internal ColumnCollection(C1FlexGrid g) { _g = g; }

        /// <summary>All columns, the fixed ones included.</summary>
        public int Count
        {
            get { return _g._cols; }
            set { _g.Reshape(_g._cells.Count, Math.Max(value, 0)); }
        }
    }
}
