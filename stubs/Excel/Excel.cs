// Stand-in for Microsoft.Office.Interop.Excel: an in-memory application, workbooks, worksheets and
// cell ranges. When the application is made visible, or when the process ends, each sheet is
// printed as a grid of cells on standard output (the stand-in's "screen").
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Excel
{
    public enum XlBordersIndex { xlEdgeLeft, xlEdgeTop, xlEdgeBottom, xlEdgeRight, xlInsideVertical, xlInsideHorizontal }
    public enum XlLineStyle { xlContinuous }
    public enum XlHAlign { xlHAlignCenter }
    public enum XlVAlign { xlVAlignCenter }

    public class Application
    {
        static readonly List<Application> shown = new List<Application>(), all = new List<Application>();
        bool visible;

        static Application()
        {
            AppDomain.CurrentDomain.ProcessExit += (s, e) => { foreach (Application app in all.Except(shown).ToList()) app.Print(Console.Out); };
        }

        public Application()
        {
            Workbooks = new Workbooks();
            all.Add(this);
        }

        public Workbooks Workbooks { get; }

        public bool Visible
        {
            get { return visible; }
            set
            {
                visible = value;
                if (!value) return;
                if (!shown.Contains(this)) shown.Add(this);
                Print(Console.Out);
            }
        }

        void Print(TextWriter _out)
        {
            foreach (Workbook wb in Workbooks.Items)
                foreach (Worksheet ws in wb.Worksheets)
                    ws.Print(_out);
            _out.Flush();
        }
    }

    public class Workbooks
    {
        internal readonly List<Workbook> Items = new List<Workbook>();

        /// <summary>
        /// Template is ignored and the workbook always starts with one sheet, whereas in Excel the
        /// argument can name a template file or a sheet type.
        /// </summary>
        public Workbook Add(object Template)
        {
            Workbook wb = new Workbook();
            Items.Add(wb);
            return wb;
        }
    }

    public class Workbook
    {
        public Workbook()
        {
            Worksheets = new Sheets();
            Worksheets.Add(null, null, null, null);
        }

        public Sheets Worksheets { get; }
    }

    public class Sheets : IEnumerable
    {
        internal readonly List<Worksheet> Items = new List<Worksheet>();
        internal Worksheet Active;
        int made;

        // A new sheet goes before the active one and becomes the active sheet.
        public Worksheet Add(object Before, object After, object Count, object Type)
        {
            Worksheet ws = new Worksheet(this, "Sheet" + (++made));
            Items.Insert(Active == null ? 0 : Items.IndexOf(Active), ws);
            Active = ws;
            return ws;
        }

        public IEnumerator GetEnumerator() { return Items.ToList().GetEnumerator(); }
    }

    public class Worksheet
    {
        readonly Sheets sheets;
        string name;
        internal readonly Dictionary<(int, int), CellData> Data = new Dictionary<(int, int), CellData>();
        internal readonly List<Range> Merged = new List<Range>();
        internal readonly Dictionary<int, double> Widths = new Dictionary<int, double>();

        internal Worksheet(Sheets _sheets, string _name)
        {
            sheets = _sheets;
            name = _name;
        }

        public string Name
        {
            get { return name; }
            set
            {
                // Excel also rejects a sheet name that begins or ends with an apostrophe, which
                // this stub does not check.
                if (string.IsNullOrEmpty(value) || value.Length > 31 || value.IndexOfAny(@"\/?*[]:".ToCharArray()) >= 0
                    || sheets.Items.Any(ws => ws != this && string.Equals(ws.name, value, StringComparison.OrdinalIgnoreCase)))
                    throw new COMException("The sheet name '" + value + "' is not valid.");
                name = value;
            }
        }

        public Range Cells { get { return new Range(this, 1, 1, 1048576, 16384); } }

        // Range[cell1, cell2] spans the two cells.
        public Range Range { get { return Cells; } }

        public void Delete()
        {
            if (sheets.Items.Count == 1) throw new COMException("A workbook must contain at least one sheet.");
            sheets.Items.Remove(this);
            if (sheets.Active == this) sheets.Active = sheets.Items[0];
        }

        internal CellData At(int _row, int _col)
        {
            CellData cd;
            if (!Data.TryGetValue((_row, _col), out cd)) Data[(_row, _col)] = cd = new CellData();
            return cd;
        }

        CellData Peek(int _row, int _col)
        {
            CellData cd;
            return Data.TryGetValue((_row, _col), out cd) ? cd : CellData.Empty;
        }

        Range MergeAt(int _row, int _col)
        {
            return Merged.FirstOrDefault(m => m.Row1 <= _row && _row <= m.Row2 && m.Col1 <= _col && _col <= m.Col2);
        }

        bool SameMerge(int _r1, int _c1, int _r2, int _c2)
        {
            Range m = MergeAt(_r1, _c1);
            return m != null && m == MergeAt(_r2, _c2);
        }

        // The grid: '-' and '|' where cells have borders, merged cells span their columns.
        internal void Print(TextWriter _out)
        {
            int rows = Data.Keys.Select(k => k.Item1).Concat(Merged.Select(m => m.Row2)).DefaultIfEmpty(0).Max();
            int cols = Data.Keys.Select(k => k.Item2).Concat(Merged.Select(m => m.Col2)).DefaultIfEmpty(0).Max();
            int[] w = new int[cols + 2];
            for (int c = 1; c <= cols; c++)
            {
                double cw;
                w[c] = Widths.TryGetValue(c, out cw) ? (int)Math.Round(cw) : 1;
                for (int r = 1; r <= rows; r++)
                    if (MergeAt(r, c) == null) w[c] = Math.Max(w[c], Peek(r, c).Text.Length);
            }
            foreach (Range m in Merged)
            {
                int span = Enumerable.Range(m.Col1, m.Col2 - m.Col1 + 1).Sum(c => w[c] + 3) - 3;
                w[m.Col2] += Math.Max(0, Peek(m.Row1, m.Col1).Text.Length - span);
            }
            _out.WriteLine("[Excel] sheet \"" + name + "\"");
            for (int r = 1; r <= rows + 1; r++)
            {
                // The rule above row r.
                string line = "";
                for (int c = 1; c <= cols + 1; c++)
                {
                    bool left = c > 1 && HRule(r, c - 1), right = c <= cols && HRule(r, c);
                    bool up = r > 1 && VRule(r - 1, c), down = r <= rows && VRule(r, c);
                    line += left || right ? "+" : up || down ? "|" : " ";
                    if (c <= cols) line += new string(right ? '-' : ' ', w[c] + 2);
                }
                if (line.Trim() != "") _out.WriteLine(line.TrimEnd());
                if (r > rows) break;
                line = "";
                for (int c = 1; c <= cols; c++)
                {
                    Range m = MergeAt(r, c);
                    if (m != null && c != m.Col1) continue;
                    int c2 = m == null ? c : m.Col2;
                    int width = Enumerable.Range(c, c2 - c + 1).Sum(i => w[i] + 3) - 3;
                    string text = m == null || r == m.Row1 ? Peek(r, c).Text : "";
                    if (Equals(Peek(m == null ? r : m.Row1, c).HAlign, XlHAlign.xlHAlignCenter))
                        text = text.PadLeft((width + text.Length) / 2);
                    line += (VRule(r, c) ? "|" : " ") + " " + text.PadRight(width) + " ";
                }
                _out.WriteLine((line + (VRule(r, cols + 1) ? "|" : "")).TrimEnd());
            }
        }

        bool HRule(int _row, int _col)
        {
            return (Peek(_row - 1, _col).Bottom || Peek(_row, _col).Top) && !SameMerge(_row - 1, _col, _row, _col);
        }

        bool VRule(int _row, int _col)
        {
            return (Peek(_row, _col - 1).Right || Peek(_row, _col).Left) && !SameMerge(_row, _col - 1, _row, _col);
        }
    }

    internal class CellData
    {
        internal static readonly CellData Empty = new CellData();
        internal object Value, HAlign, VAlign, Wrap;
        internal bool Bold, Top, Bottom, Left, Right;

        internal string Text
        {
            get { return Value == null ? "" : Convert.ToString(Value, CultureInfo.InvariantCulture); }
        }
    }

    public class Range
    {
        internal readonly Worksheet Sheet;
        internal readonly int Row1, Col1, Row2, Col2;

        internal Range(Worksheet _ws, int _row1, int _col1, int _row2, int _col2)
        {
            Sheet = _ws;
            Row1 = Math.Min(_row1, _row2);
            Col1 = Math.Min(_col1, _col2);
            Row2 = Math.Max(_row1, _row2);
            Col2 = Math.Max(_col1, _col2);
        }

        // [row, column] is a cell counted from this range's top left; [range1, range2] spans both.
        public Range this[object _a, object _b]
        {
            get
            {
                Range r1 = _a as Range, r2 = _b as Range;
                if (r1 != null && r2 != null)
                    return new Range(Sheet, Math.Min(r1.Row1, r2.Row1), Math.Min(r1.Col1, r2.Col1), Math.Max(r1.Row2, r2.Row2), Math.Max(r1.Col2, r2.Col2));
                // Excel also accepts A1-style addresses and column letters here, but this stub
                // passes them to Convert.ToInt32, which throws a FormatException.
                int row = Row1 + Convert.ToInt32(_a) - 1, col = Col1 + Convert.ToInt32(_b) - 1;
                return new Range(Sheet, row, col, row, col);
            }
        }

        internal void Each(Action<CellData> _set)
        {
            for (int r = Row1; r <= Row2; r++)
                for (int c = Col1; c <= Col2; c++)
                    _set(Sheet.At(r, c));
        }

        void EachEdge(Func<int, int, bool> _where, Action<CellData> _set)
        {
            for (int r = Row1; r <= Row2; r++)
                for (int c = Col1; c <= Col2; c++)
                    if (_where(r, c)) _set(Sheet.At(r, c));
        }

        public object Value2
        {
            // Only the top left cell's value is read, whereas Excel returns a two-dimensional
            // array for a range of several cells.
            get { CellData cd; return Sheet.Data.TryGetValue((Row1, Col1), out cd) ? cd.Value : null; }
            set { Each(cd => cd.Value = value); }
        }

        public object HorizontalAlignment { set { Each(cd => cd.HAlign = value); } }
        public object VerticalAlignment { set { Each(cd => cd.VAlign = value); } }
        public object WrapText { set { Each(cd => cd.Wrap = value); } }
        public Font Font { get { return new Font(this); } }
        public Borders Borders { get { return new Borders(this); } }

        public object ColumnWidth
        {
            // A range whose columns differ in width gives the first column's width here, where
            // Excel returns null.
            get { double w; return Sheet.Widths.TryGetValue(Col1, out w) ? w : 8.43; }
            set { for (int c = Col1; c <= Col2; c++) Sheet.Widths[c] = Convert.ToDouble(value, CultureInfo.InvariantCulture); }
        }

        // The merged area shows the top left value; the other values are dropped.
        public void Merge(object Across)
        {
            // Across is ignored; in Excel, True merges each row of the range separately.
            Sheet.Merged.RemoveAll(m => m.Row1 <= Row2 && Row1 <= m.Row2 && m.Col1 <= Col2 && Col1 <= m.Col2);
            Sheet.Merged.Add(this);
            EachEdge((r, c) => r != Row1 || c != Col1, cd => cd.Value = null);
        }

        internal void SetBorder(XlBordersIndex _index, bool _on)
        {
            switch (_index)
            {
                case XlBordersIndex.xlEdgeTop: EachEdge((r, c) => r == Row1, cd => cd.Top = _on); break;
                case XlBordersIndex.xlEdgeBottom: EachEdge((r, c) => r == Row2, cd => cd.Bottom = _on); break;
                case XlBordersIndex.xlEdgeLeft: EachEdge((r, c) => c == Col1, cd => cd.Left = _on); break;
                case XlBordersIndex.xlEdgeRight: EachEdge((r, c) => c == Col2, cd => cd.Right = _on); break;
                case XlBordersIndex.xlInsideHorizontal: EachEdge((r, c) => r < Row2, cd => cd.Bottom = _on); break;
                case XlBordersIndex.xlInsideVertical: EachEdge((r, c) => c < Col2, cd => cd.Right = _on); break;
            }
        }
    }

    public class Font
    {
        readonly Range range;
        internal Font(Range _range) { range = _range; }

        public object Bold { set { range.Each(cd => cd.Bold = Convert.ToBoolean(value)); } }
    }

    public class Borders
    {
        readonly Range range;
        internal Borders(Range _range) { range = _range; }
        public Border this[XlBordersIndex _index] { get { return new Border(range, _index); } }
    }

    public class Border
    {
        readonly Range range;
        readonly XlBordersIndex index;
        internal Border(Range _range, XlBordersIndex _index) { range = _range; index = _index; }
        /// <summary>
        /// Any style other than xlContinuous clears the border here, whereas Excel draws other
        /// styles such as dashed or double lines and clears the border only for xlLineStyleNone.
        /// </summary>
        public object LineStyle { set { range.SetBorder(index, Equals(value, XlLineStyle.xlContinuous)); } }
    }
}
