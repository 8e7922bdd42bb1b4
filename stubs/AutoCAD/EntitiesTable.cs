// Stand-in for AutoCAD's table entity (Autodesk.AutoCAD.DatabaseServices.Table and its cells, rows, columns, ranges).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using static Autodesk.AutoCAD.Geometry.Fmt;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Imitates AutoCAD's table entity by keeping row heights, column widths, per-cell data and
    /// merge ranges inside Table. Cell, CellRange, Row and Column are views onto a rectangle of
    /// that grid: their getters read the top-left cell and their setters write every cell in the
    /// rectangle.
    /// </summary>
    public enum CellAlignment { TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6, BottomLeft = 7, BottomCenter = 8, BottomRight = 9 }
    public enum ParseOption { ParseOptionNone = 0 }

    internal class CellData
    {
        public string Text = "";
        public double? Height;
        public CellAlignment? Alignment;
        public ObjectId? StyleId;
        public double Rotation;
    }

    public class CellContent
    {
        private readonly Cell cell;
        internal CellContent(Cell cell) { this.cell = cell; }
        public double Rotation { get => cell.Data(cell.TopRow, cell.LeftColumn).Rotation; set => cell.Each(d => d.Rotation = value); }
    }

    public class CellContentsCollection
    {
        private readonly Cell cell;
        internal CellContentsCollection(Cell cell) { this.cell = cell; }
        /// <summary>
        /// The index is ignored, so every index gives the same single content of the cell. An
        /// AutoCAD cell can hold several content items, one per index.
        /// </summary>
        public CellContent this[int index] => new CellContent(cell);
    }

    // a cell, and (as CellRange, Row, Column) a block of cells whose setters apply to every cell in it
    public class Cell
    {
        internal readonly Table table;
        internal Cell(Table t, int r0, int c0, int r1, int c1) { table = t; TopRow = r0; LeftColumn = c0; BottomRow = r1; RightColumn = c1; }
        public int TopRow { get; }
        public int LeftColumn { get; }
        public int BottomRow { get; }
        public int RightColumn { get; }
        internal CellData Data(int r, int c) => table.cells[r][c];
        internal void Each(Action<CellData> a)
        {
            for (int r = TopRow; r <= BottomRow; r++) for (int c = LeftColumn; c <= RightColumn; c++) a(Data(r, c));
        }
        public string TextString { get => Data(TopRow, LeftColumn).Text; set => Each(d => d.Text = value ?? ""); }
        /// <summary>
        /// The parse option is ignored, and the value is stored only as text, converted in the
        /// current culture. AutoCAD keeps the value together with its data type.
        /// </summary>
        public void SetValue(object value, ParseOption option) => TextString = Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture);
        public double? TextHeight { get => Data(TopRow, LeftColumn).Height; set => Each(d => d.Height = value); }
        public CellAlignment? Alignment { get => Data(TopRow, LeftColumn).Alignment; set => Each(d => d.Alignment = value); }
        public ObjectId? TextStyleId { get => Data(TopRow, LeftColumn).StyleId; set => Each(d => d.StyleId = value); }
        public CellContentsCollection Contents => new CellContentsCollection(this);
        public bool? IsMerged => table.merged.Any(Covers);
        public CellRange GetMergeRange() => table.merged.FirstOrDefault(Covers) ?? new CellRange(table, TopRow, LeftColumn, TopRow, LeftColumn);
        private bool Covers(CellRange m) => TopRow >= m.TopRow && TopRow <= m.BottomRow && LeftColumn >= m.LeftColumn && LeftColumn <= m.RightColumn;
    }

    public class CellRange : Cell
    {
        internal CellRange(Table t, int r0, int c0, int r1, int c1) : base(t, r0, c0, r1, c1) { }
        public static CellRange Create(Table table, int topRow, int leftColumn, int bottomRow, int rightColumn)
        {
            if (topRow < 0 || leftColumn < 0 || bottomRow >= table.heights.Count || rightColumn >= table.widths.Count || bottomRow < topRow || rightColumn < leftColumn)
                throw Err.Fail(Runtime.ErrorStatus.InvalidIndex);
            return new CellRange(table, topRow, leftColumn, bottomRow, rightColumn);
        }
    }

    public class Row : CellRange
    {
        internal Row(Table t, int r) : base(t, r, 0, r, t.widths.Count - 1) { }
        public double Height { get => table.heights[TopRow]; set => table.heights[TopRow] = value; }
    }

    public class Column : CellRange
    {
        internal Column(Table t, int c) : base(t, 0, c, t.heights.Count - 1, c) { }
        public double Width { get => table.widths[LeftColumn]; set => table.widths[LeftColumn] = value; }
    }

    public class RowsCollection : IEnumerable<Row>
    {
        private readonly Table t;
        internal RowsCollection(Table t) { this.t = t; }
        public int Count => t.heights.Count;
        public Row this[int index] => index >= 0 && index < Count ? new Row(t, index) : throw Err.Fail(Runtime.ErrorStatus.InvalidIndex);
        public IEnumerator<Row> GetEnumerator() => Enumerable.Range(0, Count).Select(i => new Row(t, i)).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ColumnsCollection : IEnumerable<Column>
    {
        private readonly Table t;
        internal ColumnsCollection(Table t) { this.t = t; }
        public int Count => t.widths.Count;
        public Column this[int index] => index >= 0 && index < Count ? new Column(t, index) : throw Err.Fail(Runtime.ErrorStatus.InvalidIndex);
        public IEnumerator<Column> GetEnumerator() => Enumerable.Range(0, Count).Select(i => new Column(t, i)).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class TableCells
    {
        private readonly Table t;
        internal TableCells(Table t) { this.t = t; }
        public Cell this[int row, int column] =>
            row >= 0 && column >= 0 && row < t.heights.Count && column < t.widths.Count ? new Cell(t, row, column, row, column) : throw Err.Fail(Runtime.ErrorStatus.InvalidIndex);
    }

    public class Table : Entity
    {
        internal readonly List<double> heights = new List<double>();
        internal readonly List<double> widths = new List<double>();
        internal List<List<CellData>> cells = new List<List<CellData>>();
        internal readonly List<CellRange> merged = new List<CellRange>();
        public Table() { SetSize(1, 1); }
        public Point3d Position { get; set; }
        public double Rotation { get; set; }
        public RowsCollection Rows => new RowsCollection(this);
        public ColumnsCollection Columns => new ColumnsCollection(this);
        public TableCells Cells => new TableCells(this);
        public void SetSize(int rows, int columns)
        {
            if (rows < 1 || columns < 1) throw Err.Fail(Runtime.ErrorStatus.InvalidInput);
            while (heights.Count < rows) heights.Add(7.5);
            while (widths.Count < columns) widths.Add(20);
            heights.RemoveRange(rows, heights.Count - rows);
            widths.RemoveRange(columns, widths.Count - columns);
            cells = Enumerable.Range(0, rows).Select(r => Enumerable.Range(0, columns)
                .Select(c => r < cells.Count && c < cells[r].Count ? cells[r][c] : new CellData()).ToList()).ToList();
            merged.RemoveAll(m => m.BottomRow >= rows || m.RightColumn >= columns);
        }
        public void MergeCells(CellRange range) => merged.Add(range);
        public override void TransformBy(Matrix3d m) { Position = m.Apply(Position); Rotation += TurnOf(m); }
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            double w = widths.Sum(), h = heights.Sum();
            var u = new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0); var v = new Vector3d(u.Y, -u.X, 0);
            return new[] { Position, Position + u * w, Position + u * w + v * h, Position + v * h };
        }
        public override string Describe() =>
            "at " + Position + " rotation " + D(Rotation) + " " + heights.Count + "x" + widths.Count +
            (merged.Count > 0 ? " merged " + string.Join(" ", merged.Select(m => m.TopRow + "," + m.LeftColumn + "-" + m.BottomRow + "," + m.RightColumn)) : "") + Props() +
            string.Concat(cells.Select(r => "\n  | " + string.Join(" | ", r.Select(c => c.Text))));
    }
}
