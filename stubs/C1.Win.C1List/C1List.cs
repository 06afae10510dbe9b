// Stand-in for ComponentOne's C1.Win.C1List list control: the data-binding members (DataSource,
// DataMember, DisplayMember, ValueMember, SelectedIndex/SelectedValue, Columns with CellText,
// Splits' display columns) and the appearance members the designer files set, over a WinForms
// ListBox. Each row shows the values of its visible columns, tab-separated.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1List
{
    public enum LineStyleEnum { None = 0, Single = 1, Double = 2, Raised = 3, Inset = 4 }

    public enum VisualStyle { Custom = 0, System = 1, Office2007Blue = 2, Office2007Black = 3, Office2007Silver = 4 }

    public class GridLines
    {
        public LineStyleEnum Style { get; set; }
        public Color Color { get; set; }
    }

    /// <summary>One column of the bound data.</summary>
    public class C1DataColumn
    {
        private readonly C1List _owner;

        internal C1DataColumn(C1List owner, string dataField)
        {
            _owner = owner;
            DataField = dataField;
            Caption = dataField;
        }

        public string Caption { get; set; }
        public string DataField { get; set; }

        /// <summary>The text of this column in the given row.</summary>
        public string CellText(int row)
        {
            object item = _owner.RowAt(row);
            object v = C1List.FieldValue(item, DataField);
            return v == null || v is DBNull ? "" : Convert.ToString(v);
        }
    }

    public class C1DataColumnCollection : IEnumerable
    {
        internal readonly List<C1DataColumn> List = new List<C1DataColumn>();

        public int Count => List.Count;
        public C1DataColumn this[int index] => List[index];
        /// <summary>The column bound to the field of that name, or Nothing.</summary>
        public C1DataColumn this[string name] => List.FirstOrDefault(c => string.Equals(c.DataField, name, StringComparison.OrdinalIgnoreCase));
        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class C1DisplayColumn
    {
        internal C1DisplayColumn(C1DataColumn col) { DataColumn = col; }
        public C1DataColumn DataColumn { get; }
        public bool Visible { get; set; } = true;
        /// <summary>
        /// Width is only stored: nothing here lays out by it, because each row is tab-separated
        /// text at the ListBox's tab stops. The ComponentOne list sizes each column from its
        /// display column's width.
        /// </summary>
        public int Width { get; set; } = 100;
    }

    public class C1DisplayColumnCollection
    {
        internal readonly List<C1DisplayColumn> List = new List<C1DisplayColumn>();
        public int Count => List.Count;
        public C1DisplayColumn this[int index] => List[index];
        public C1DisplayColumn this[C1DataColumn col] => List.FirstOrDefault(d => d.DataColumn == col);
        public C1DisplayColumn this[string name] => List.FirstOrDefault(d => string.Equals(d.DataColumn.DataField, name, StringComparison.OrdinalIgnoreCase));
    }

    public class Split
    {
        public C1DisplayColumnCollection DisplayColumns { get; } = new C1DisplayColumnCollection();
    }

    public class SplitCollection
    {
        internal readonly List<Split> List = new List<Split> { new Split() };
        public int Count => List.Count;
        public Split this[int index] => List[index];
    }

    /// <summary>A data-bound list whose rows show their columns' values.</summary>
    public class C1List : ListBox, ISupportInitialize
    {
        private object _dataSource;
        private string _dataMember = "";
        private string _displayMember = "";
        private string _valueMember = "";
        private readonly List<object> _rows = new List<object>();

        public C1List()
        {
            UseTabStops = true;
            FormattingEnabled = true;
        }

        public C1DataColumnCollection Columns { get; } = new C1DataColumnCollection();
        public SplitCollection Splits { get; } = new SplitCollection();
        public List<Image> Images { get; } = new List<Image>();
        public GridLines RowDivider { get; } = new GridLines();

        public char AddItemSeparator { get; set; } = ';';
        /// <summary>
        /// AlternatingRows, Caption, the caption and footer heights, DeadAreaBackColor,
        /// ExtendRightColumn, RowSubDividerColor, VisualStyle and RowDivider are only stored in
        /// this stub and leave the list's look unchanged, whereas the ComponentOne list draws and
        /// lays out with them.
        /// </summary>
        public bool AlternatingRows { get; set; }
        public string Caption { get; set; } = "";
        public int CaptionHeight { get; set; }
        public int ColumnCaptionHeight { get; set; }
        public int ColumnFooterHeight { get; set; }
        public Color DeadAreaBackColor { get; set; }
        public bool ExtendRightColumn { get; set; }
        public long MatchEntryTimeout { get; set; }
        public Color RowSubDividerColor { get; set; }
        public string PropBag { get; set; }
        public VisualStyle VisualStyle { get; set; }

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>The bound rows (a DataTable, a DataView or any list).</summary>
        public new object DataSource
        {
            get { return _dataSource; }
            set { _dataSource = value; Rebind(); }
        }

        public string DataMember
        {
            get { return _dataMember; }
            set { _dataMember = value ?? ""; Rebind(); }
        }

        /// <summary>The field shown when the list has one column; otherwise every visible column shows.</summary>
        public new string DisplayMember
        {
            get { return _displayMember; }
            set { _displayMember = value ?? ""; RefreshRows(); }
        }

        /// <summary>The field SelectedValue reads.</summary>
        public new string ValueMember
        {
            get { return _valueMember; }
            set { _valueMember = value ?? ""; }
        }

        public new object SelectedValue
        {
            get
            {
                object row = RowAt(SelectedIndex);
                if (row == null) return null;
                return _valueMember.Length == 0 ? row : FieldValue(row, _valueMember);
            }
        }

        public int ListCount => _rows.Count;

        /// <summary>Removes the columns, so the next binding builds them again.</summary>
        public void ClearFields()
        {
            Columns.List.Clear();
            Splits[0].DisplayColumns.List.Clear();
        }

        internal object RowAt(int index) => index >= 0 && index < _rows.Count ? _rows[index] : null;

        internal static object FieldValue(object row, string field)
        {
            if (row == null || string.IsNullOrEmpty(field)) return null;
            if (row is DataRowView drv) return drv.Row.Table.Columns.Contains(field) ? drv[field] : null;
            if (row is DataRow dr) return dr.Table.Columns.Contains(field) ? dr[field] : null;
            PropertyDescriptor pd = TypeDescriptor.GetProperties(row).Find(field, true);
            return pd?.GetValue(row);
        }

        private void Rebind()
        {
            _rows.Clear();
            ClearFields();
            object src = _dataSource;
            if (src is DataSet ds) src = _dataMember.Length > 0 && ds.Tables.Contains(_dataMember) ? ds.Tables[_dataMember] : (ds.Tables.Count > 0 ? ds.Tables[0] : null);
            if (src is DataTable dt) src = dt.DefaultView;
            if (src is DataView dv)
            {
                foreach (DataColumn c in dv.Table.Columns) AddColumn(c.ColumnName);
                foreach (DataRowView r in dv) _rows.Add(r);
            }
            else if (src is IEnumerable list && !(src is string))
            {
                foreach (object o in list)
                {
                    if (_rows.Count == 0)
                        foreach (PropertyDescriptor pd in TypeDescriptor.GetProperties(o)) AddColumn(pd.Name);
                    _rows.Add(o);
                }
            }
            RefreshRows();
        }

        private void AddColumn(string name)
        {
            var col = new C1DataColumn(this, name);
            Columns.List.Add(col);
            Splits[0].DisplayColumns.List.Add(new C1DisplayColumn(col));
        }

        private void RefreshRows()
        {
            BeginUpdate();
            Items.Clear();
            for (int i = 0; i < _rows.Count; i++) Items.Add(RowText(i));
            EndUpdate();
        }

        private string RowText(int i)
        {
            if (Columns[_displayMember] != null && Columns.Count == 1) return Columns[_displayMember].CellText(i);
            var cells = Splits[0].DisplayColumns.List.Where(d => d.Visible).Select(d => d.DataColumn.CellText(i));
            return string.Join("\t", cells);
        }
    }
}
