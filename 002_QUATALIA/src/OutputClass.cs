/*
 * Each public overload pairs one report's settings with its item list, builds the header from the
 * column list and a lazy sequence of string rows, and passes both to one of two writers. Rows come
 * from iterator methods, so column values are computed only while a writer enumerates them. The
 * Excel writer fills the sheet cell by cell as it enumerates. The AutoCAD writer first collects
 * every row, because the table has to be sized before its cells are set. Both writers advance the
 * progress bar by one step per row.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using QUATALIA.AlignmentData;
using QUATALIA.CorridorData;
using QUATALIA.ProfileData;
using Excel = Microsoft.Office.Interop.Excel;

namespace QUATALIA
{
    // Writes a report to Excel or to a drawing table: a title row (the report name), a header row
    // (the column names), then one row per item with each column's value at its precision.
    internal static class OutputClass
    {
        /// <summary>
        /// Each ExcelOutput overload matches one report kind and item type. Head runs at once, but
        /// the Rows body does not start until ToExcel enumerates it, so no column value is computed
        /// if Excel is missing or the workbook cannot be created.
        /// </summary>
        internal static void ExcelOutput(AlignmentTableClass _atc, List<AlignmentSubEntity> _ents, ref ToolStripProgressBar _pb)
        { ToExcel(Head(_atc), Rows(_atc, _ents), ref _pb); }

        internal static void ExcelOutput(AlignmentTableClass _atc, List<AlignmentPointClass> _pnts, ref ToolStripProgressBar _pb)
        { ToExcel(Head(_atc), Rows(_atc, _pnts), ref _pb); }

        internal static void ExcelOutput(AlignmentTableClass _atc, List<AlignmentPIClass> _pis, ref ToolStripProgressBar _pb)
        { ToExcel(Head(_atc), Rows(_atc, _pis), ref _pb); }

        internal static void ExcelOutput(ProfileTableClass _ptc, List<ProfileEntity> _ents, ref ToolStripProgressBar _pb)
        { ToExcel(Head(_ptc), Rows(_ptc, _ents), ref _pb); }

        internal static void ExcelOutput(ProfileTableClass _ptc, List<ProfilePointClass> _pnts, ref ToolStripProgressBar _pb)
        { ToExcel(Head(_ptc), Rows(_ptc, _pnts), ref _pb); }

        internal static void ExcelOutput(CorridorTableClass _ctc, double[] _stations, ref ToolStripProgressBar _pb)
        { ToExcel(Head(_ctc), Rows(_ctc, _stations), ref _pb); }

        /// <summary>
        /// The finished table is handed back through the out parameter; this method does not place
        /// it in any drawing.
        /// </summary>
        internal static void AutoCADOutput(AlignmentTableClass _atc, List<AlignmentSubEntity> _ents, out Table _table, ref ToolStripProgressBar _pb)
        { _table = ToAutoCAD(Head(_atc), Rows(_atc, _ents), ref _pb); }

        internal static void AutoCADOutput(AlignmentTableClass _atc, List<AlignmentPointClass> _pnts, out Table _table, ref ToolStripProgressBar _pb)
        { _table = ToAutoCAD(Head(_atc), Rows(_atc, _pnts), ref _pb); }

        internal static void AutoCADOutput(AlignmentTableClass _atc, List<AlignmentPIClass> _pis, out Table _table, ref ToolStripProgressBar _pb)
        { _table = ToAutoCAD(Head(_atc), Rows(_atc, _pis), ref _pb); }

        internal static void AutoCADOutput(ProfileTableClass _ptc, List<ProfileEntity> _ents, out Table _table, ref ToolStripProgressBar _pb)
        { _table = ToAutoCAD(Head(_ptc), Rows(_ptc, _ents), ref _pb); }

        internal static void AutoCADOutput(ProfileTableClass _ptc, List<ProfilePointClass> _pnts, out Table _table, ref ToolStripProgressBar _pb)
        { _table = ToAutoCAD(Head(_ptc), Rows(_ptc, _pnts), ref _pb); }

        internal static void AutoCADOutput(CorridorTableClass _ctc, double[] _stations, out Table _table, ref ToolStripProgressBar _pb)
        { _table = ToAutoCAD(Head(_ctc), Rows(_ctc, _stations), ref _pb); }

        // Title, column names and column widths of a report.
        class HeadClass
        {
            internal string Title;
            /// <summary>
            /// Names and Widths are parallel arrays indexed by column, and both writers read them
            /// up to the length of Names.
            /// </summary>
            internal string[] Names;
            internal double[] Widths;
        }

        /// <summary>
        /// The order of the Columns list sets the order of the output columns.
        /// </summary>
        static HeadClass Head(AlignmentTableClass _t)
        { return new HeadClass { Title = _t.ReportName, Names = _t.Columns.Select(c => c.Name).ToArray(), Widths = _t.Columns.Select(c => c.Width).ToArray() }; }

        static HeadClass Head(ProfileTableClass _t)
        { return new HeadClass { Title = _t.ReportName, Names = _t.Columns.Select(c => c.Name).ToArray(), Widths = _t.Columns.Select(c => c.Width).ToArray() }; }

        static HeadClass Head(CorridorTableClass _t)
        { return new HeadClass { Title = _t.ReportName, Names = _t.Columns.Select(c => c.Name).ToArray(), Widths = _t.Columns.Select(c => c.Width).ToArray() }; }

        static IEnumerable<string[]> Rows(AlignmentTableClass _t, List<AlignmentSubEntity> _ents)
        {
            foreach (AlignmentSubEntity ent in _ents)
                yield return _t.Columns.Select(c => AlignmentDataClass.GetData(_t.Align, c.Prop, ent, c.Precision)).ToArray();
        }

        // The previous item is null on the first row.
        static IEnumerable<string[]> Rows(AlignmentTableClass _t, List<AlignmentPointClass> _pnts)
        {
            AlignmentPointClass pre = null;
            foreach (AlignmentPointClass pnt in _pnts)
            {
                yield return _t.Columns.Select(c => AlignmentDataClass.GetData(_t.Align, c.Prop, pnt, c.Precision, c.Align2, c.Prof, pre)).ToArray();
                // pre is updated only after the row is yielded, so each row sees the item before
                // it: for points A, B and C the rows get null, A and B.
                pre = pnt;
            }
        }

        static IEnumerable<string[]> Rows(AlignmentTableClass _t, List<AlignmentPIClass> _pis)
        {
            AlignmentPIClass pre = null;
            foreach (AlignmentPIClass pi in _pis)
            {
                yield return _t.Columns.Select(c => AlignmentDataClass.GetData(_t.Align, c.Prop, pi, c.Precision, pre)).ToArray();
                pre = pi;
            }
        }

        static IEnumerable<string[]> Rows(ProfileTableClass _t, List<ProfileEntity> _ents)
        {
            foreach (ProfileEntity ent in _ents)
                yield return _t.Columns.Select(c => ProfileDataClass.GetData(_t.Align, c.Prop, ent, c.Precision)).ToArray();
        }

        static IEnumerable<string[]> Rows(ProfileTableClass _t, List<ProfilePointClass> _pnts)
        {
            ProfilePointClass pre = null;
            foreach (ProfilePointClass pnt in _pnts)
            {
                // Profile point rows pass the table-level profile Prf as well as the column's own
                // Prof.
                yield return _t.Columns.Select(c => ProfileDataClass.GetData(_t.Align, c.Prop, pnt, c.Precision, _t.Prf, c.Prof, pre)).ToArray();
                pre = pnt;
            }
        }

        // On the first row the previous station is the station itself.
        static IEnumerable<string[]> Rows(CorridorTableClass _t, double[] _stations)
        {
            // One CorridorStationsClass instance is shared by every row and column of the report.
            CorridorStationsClass csc = new CorridorStationsClass();
            for (int i = 0; i < _stations.Length; i++)
            {
                // For stations {0, 20, 40} the pairs (pre, sta) are (0, 0), (0, 20) and (20, 40).
                double pre = _stations[i > 0 ? i - 1 : i], sta = _stations[i];
                yield return _t.Columns.Select(c => csc.GetValue(c.Property, c.Precision, pre, sta, c.Code, c.Subassembly, _t.Baseline, _t.Align, _t.Prof)).ToArray();
            }
        }

        static void ToExcel(HeadClass _head, IEnumerable<string[]> _rows, ref ToolStripProgressBar _pb)
        {
            Excel.Application app;
            Excel.Workbook wb;
            Excel.Worksheet ws;
            // These checks return after a warning dialog and before any row is enumerated, so the
            // progress bar is not moved.
            if (!GeneralExcelClass.IsExcel())
            {
                TaskDialogClass.SimpleTaskDialog("Microsoft Excel не найден на этом компьютере!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                return;
            }
            if (!GeneralExcelClass.InitExcelApp(out app, out wb, out ws, _head.Title))
            {
                TaskDialogClass.SimpleTaskDialog("Не удалось создать документ Microsoft Excel!", "", Autodesk.Windows.TaskDialogIcon.Warning, 200);
                return;
            }
            // Excel cells are 1-based: row 1 holds the title, row 2 the column names, and data
            // starts at row 3, which r tracks.
            int n = _head.Names.Length, r = 3;
            // The title range runs from column 1 to column n of row 1.
            GeneralExcelClass.ReportTitle(ws, Cell(ws, 1, 1), Cell(ws, 1, n), _head.Title);
            for (int c = 1; c <= n; c++)
            {
                Cell(ws, 2, c).Value2 = _head.Names[c - 1];
                Cell(ws, 2, c).ColumnWidth = _head.Widths[c - 1];
            }
            GeneralExcelClass.AllBorders(ws, Cell(ws, 1, 1), Cell(ws, 2, n), true);
            foreach (string[] row in _rows)
            {
                // Each row array is read by column index up to n, so it must have one value per
                // column name.
                for (int c = 1; c <= n; c++) Cell(ws, r, c).Value2 = row[c - 1];
                r++;
                _pb.PerformStep();
            }
            // r stays 3 when there are no rows, so an empty report gets no data borders; with two
            // rows r ends at 5 and borders cover rows 3 to 4.
            if (r > 3) GeneralExcelClass.AllBorders(ws, Cell(ws, 3, 1), Cell(ws, r - 1, n), false);
            // Excel is shown only after all rows are written.
            app.Visible = true;
        }

        static Excel.Range Cell(Excel.Worksheet _ws, int _row, int _col)
        { return (Excel.Range)_ws.Cells[_row, _col]; }

        static Table ToAutoCAD(HeadClass _head, IEnumerable<string[]> _rows, ref ToolStripProgressBar _pb)
        {
            // Rows are buffered because SetSize needs the row count, so the progress bar tracks
            // value computation here, not the writing of cells.
            List<string[]> rows = new List<string[]>();
            foreach (string[] row in _rows)
            {
                rows.Add(row);
                _pb.PerformStep();
            }
            int n = _head.Names.Length;
            Table t = new Table();
            // Two extra rows hold the title and the header: 10 items and 4 columns give a 12 by 4
            // table.
            t.SetSize(rows.Count + 2, n);
            // Row 0 is merged across every column so the title spans the full table width.
            t.MergeCells(CellRange.Create(t, 0, 0, 0, n - 1));
            GeneralAutoCADClass.SetAutoCADTableValue(ref t, 0, 0, _head.Title);
            for (int c = 0; c < n; c++)
                GeneralAutoCADClass.SetAutoCADTableValue(ref t, 1, c, _head.Names[c], _head.Widths[c]);
            for (int r = 0; r < rows.Count; r++)
                for (int c = 0; c < n; c++)
                    GeneralAutoCADClass.SetAutoCADTableValue(ref t, r + 2, c, rows[r][c]);
            return t;
        }
    }
}
