using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Xunit;
using static QUATALIA.Tests.HostDriver;

namespace QUATALIA.Tests
{
    [Collection("Windows")]
    public class CorridorReportTests
    {
        // corridor.txt: alignment "Axis" a line from A to B, profile "Axis FG" straight from (0, 50) to (100, 52), assembly
        // "Lane" with one subassembly "LaneRight" (points below, as offset right / elevation; links "Top" = points 0-1,
        // "Side" = 1-2 (vertical); shape "Pave" = the ring 0-1-2-3), corridor "Road" of two regions meeting at 42.5.
        const double Ax = 1000, Ay = 2000, Bx = 1080, By = 2060, Z0 = 50, Z1 = 52;
        static readonly double[][] Pts = { new[] { 0.0, 0 }, new[] { 3, -0.06 }, new[] { 3, -0.36 }, new[] { 0, -0.30 } };
        static readonly double[][] Regions = { new[] { 0, 42.5, 20 }, new[] { 42.5, 100, 30 } };   // start, end, frequency

        static readonly double Len = Math.Sqrt((Bx - Ax) * (Bx - Ax) + (By - Ay) * (By - Ay)), Ux = (Bx - Ax) / Len, Uy = (By - Ay) / Len;
        // Plan position at station s and offset o (right of the direction of travel).
        static double East(double s, double o) => Ax + Ux * s + Uy * o;
        static double North(double s, double o) => Ay + Uy * s - Ux * o;
        static double Z(double s) => Z0 + (Z1 - Z0) * s / 100;
        static double Area() => Math.Abs(Enumerable.Range(0, 4).Sum(i => Pts[i][0] * Pts[(i + 1) % 4][1] - Pts[(i + 1) % 4][0] * Pts[i][1])) / 2;
        // A region's stations: its start, every frequency from the start, its end.
        static IEnumerable<double> RegionStations(double[] r)
        {
            for (double s = r[0]; s < r[1]; s += r[2]) yield return s;
            yield return r[1];
        }
        static string Sta(double s) => Math.Floor(s / 100) + "+" + (s % 100).ToString("00.00", CultureInfo.InvariantCulture);
        static string F(double v) => v.ToString("0.00");


        // QUATALIA -> corridor panel -> corridor, baseline, both regions, assembly, subassembly -> columns ("property" or
        // "property@code") -> more -> output -> OK (a table is placed at 0,0). Returns the report as the output holds it:
        // the Excel sheet's printed grid or the drawing table's cells, title row first.
        static List<string[]> Report(HostDriver h, bool excel, Action<Control> more, params string[] columns)
        {
            Exception error = null;
            var seen = h.Report(excel, f =>
            {
                Call(f, "linklabel_corridor_LinkClicked", null, null);
                var p = Panel(f);
                Get<ComboBox>(p, "cb_corridors").SelectedItem = "Road";
                Get<ComboBox>(p, "cb_baselines").SelectedIndex = 0;
                var regions = Get<CheckedListBox>(p, "chlb_regions");
                for (int i = 0; i < regions.Items.Count; i++) regions.SetItemChecked(i, true);
                Get<ComboBox>(p, "cb_assembly").SelectedItem = "Lane";
                Get<ComboBox>(p, "cb_subassembly").SelectedItem = "LaneRight";
                foreach (var c in columns)
                {
                    var parts = c.Split('@');
                    Get<ComboBox>(p, "cb_property").SelectedItem = parts[0];
                    if (parts.Length > 1) Get<ComboBox>(p, "cb_code").SelectedItem = parts[1];
                    Call(p, "button_add_Click", null, null);
                }
                more?.Invoke(p);
                Get<RadioButton>(p, excel ? "rb_outexcel" : "rb_outacad").Checked = true;
                Get<TextBox>(f, "tb_reportname").Text = "Коридор";
                try { Get<Button>(f, "btn_ok").PerformClick(); } catch (Exception e) { error = e; }
                f.Close();
            });
            if (error != null) throw error;
            return seen;
        }

        // Title, header names, then the rows.
        static void AssertReport(List<string[]> seen, string[] columns, List<string[]> rows)
        {
            Assert.Equal("Коридор", seen[0][0]);
            Assert.Equal(columns.Select(c => c.Split('@')[0]), seen[1]);
            Assert.Equal(string.Join("\n", rows.Select(r => string.Join(" ; ", r))), string.Join("\n", seen.Skip(2).Select(r => string.Join(" ; ", r))));
        }

        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void ReportOfTwoRegionsGivesEachStationOnceWithPointLinkAndShapeFiguresToExcelAndToADrawingTable(bool excel)
        {
            var h = new HostDriver("tests/QUATALIA.Tests/corridor.txt");
            var columns = new[] { "Пикет", "Северное положение точки трассы", "Восточное положение точки трассы",
                "Отметка точки@ETW", "Смещение от базовой линии@ETW", "Северное положение точки@ETW", "Восточное положение точки@ETW",
                "Длина звена@Top", "Длина звена@Side", "Уклон звена@Top", "Площадь фигуры@Pave", "Объем до предыдущей фигуры@Pave" };
            var seen = Report(h, excel, null, columns);

            var stations = Regions.SelectMany(RegionStations).Distinct().OrderBy(s => s).ToList();
            double[] etw = Pts[1], crown = Pts[0], sub = Pts[2];
            var rows = stations.Select((s, i) => new[] {
                Sta(s), F(North(s, 0)), F(East(s, 0)),
                F(Z(s) + etw[1]), F(etw[0]), F(North(s, etw[0])), F(East(s, etw[0])),
                F(Math.Sqrt(Math.Pow(etw[0] - crown[0], 2) + Math.Pow(etw[1] - crown[1], 2))),
                F(Math.Sqrt(Math.Pow(sub[0] - etw[0], 2) + Math.Pow(sub[1] - etw[1], 2))), F((etw[1] - crown[1]) / (etw[0] - crown[0]) * 1000),
                F(Area()), F(Area() * (s - stations[Math.Max(0, i - 1)])) }).ToList();
            AssertReport(seen, columns, rows);
        }

        // A column's property changed in the table to a code property leaves its precision cell empty (no precision
        // applies to a code); the report still gives the code at each station, also under a culture with a decimal comma.
        [Fact]
        public void ACodeColumnWithoutAPrecisionGivesTheCode()
        {
            var h = new HostDriver("tests/QUATALIA.Tests/corridor.txt");
            var culture = CultureInfo.CurrentCulture;
            CultureInfo.CurrentCulture = new CultureInfo("ru-RU");
            List<string[]> seen;
            try
            {
                seen = Report(h, false, p =>
                {
                    var g = Get<DataGridView>(p, "dgv_table");
                    g.Rows[3].Cells[1].Value = "Код фигуры";
                    Call(p, "dgv_table_CellEndEdit", null, new DataGridViewCellEventArgs(1, 3));
                }, "Пикет", "Площадь фигуры@Pave");
            }
            finally { CultureInfo.CurrentCulture = culture; }
            var stations = Regions.SelectMany(RegionStations).Distinct().OrderBy(s => s).ToList();
            Assert.Equal(stations.Select(s => Sta(s) + " Pave"), seen.Skip(2).Select(r => r[0] + " " + r[1]));
        }
    }
}
