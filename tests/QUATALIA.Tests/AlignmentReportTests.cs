using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using static QUATALIA.Tests.HostDriver;

namespace QUATALIA.Tests
{
    // Alignment reports (by elements, by points, by PIs) through the QUATALIA command on alignment.txt:
    // "Trace" = line (0,0)-(100,0), arc left R100 centre (100,100) to (200,100), line to (200,200),
    // arc right R100 centre (300,200) to (300,300), line to (400,300); profile "Trace FG" 100 m at 0 to 106 m at 300.
    // "Spiral" = line, spiral in 40 m, arc R100, spiral out 20 m, line: 60 degrees left, ending at 334.724.
    // "T4" = three lines: 45 degrees left at (100,0), 45 degrees right at (170.71,70.71).
    [Collection("Windows")]
    public class AlignmentReportTests
    {
        const string Drawing = "tests/QUATALIA.Tests/alignment.txt";
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        const double R = 100;
        static readonly double A = R * Math.PI / 2;                               // each arc of Trace turns 90 degrees
        static readonly double[] Ends = { 0, 100, 100 + A, 200 + A, 200 + 2 * A, 300 + 2 * A };   // element bounds of Trace


        // Runs QUATALIA with the alignment panel set (report type 0/1/2, columns added from the property list, step,
        // output) and OK; returns the data rows the stand-in Excel printed or the drawing table holds.
        static List<string[]> Report(HostDriver h, string align, int kind, string[] props, bool excel, string step = "20", bool pick = false)
        {
            var console = Console.Out; var sw = new StringWriter();
            Exception error = null;
            Console.SetOut(sw);
            try
            {
                var answers = pick ? new[] { h.Session.Database.AllObjects.OfType<Autodesk.Civil.DatabaseServices.Alignment>().Single(a => a.Name == align).Handle.ToString(), "10,20" }
                    : new[] { "10,20" };
                h.Run("QUATALIA", answers, f =>
                {
                    var p = Panel(f);
                    if (pick) Call(p, "button_pickalignment_Click", null, null);   // picked in the drawing: its site and name are selected
                    else
                    {
                        Get<ComboBox>(p, "cb_sites").SelectedItem = "Site 1";
                        Get<ComboBox>(p, "cb_alignments").SelectedItem = align;
                    }
                    Get<ComboBox>(p, "cb_reporttype").SelectedIndex = kind;
                    var dgv = Get<DataGridView>(p, "dgv_table");
                    foreach (var prop in props)
                    {
                        Get<ComboBox>(p, "cb_properties").SelectedItem = prop;
                        Call(p, "button_add_Click", null, null);
                        if (prop == "Отметка профиля") dgv.Rows[3].Cells[dgv.ColumnCount - 1].Value = "Trace FG";
                    }
                    Get<TextBox>(p, "tb_interval").Text = step;
                    Get<RadioButton>(p, excel ? "rb_outexcel" : "rb_outacad").Checked = true;
                    Get<TextBox>(f, "tb_reportname").Text = "Trace report";
                    try { Get<Button>(f, "btn_ok").PerformClick(); } catch (Exception e) { error = e; }
                    f.Close();
                });
            }
            finally { Console.SetOut(console); }
            if (error != null) throw error;
            IEnumerable<string> lines = excel ? sw.ToString().Split('\n')
                : h.Session.ListText().Split('\n').SkipWhile(l => !l.Contains(" Table ")).Skip(1);
            return lines.Select(l => l.Trim()).TakeWhile(l => l.StartsWith("|") || l.StartsWith("+") || l.StartsWith("[Excel]"))
                .Where(l => l.StartsWith("|")).Skip(2)                                   // title and header rows
                .Select(l => l.Split('|').Skip(1).Take(props.Length).Select(c => c.Trim()).ToArray()).ToList();
        }

        // Both outputs give the same rows; returns them.
        static List<string[]> BothOutputs(string align, int kind, params string[] props)
        {
            var h = new HostDriver(Drawing);
            var table = Report(h, align, kind, props, false);
            Assert.Contains("Table", h.Session.ListText());
            Assert.Contains("(10,20,0)", h.Session.ListText());
            var sheet = Report(new HostDriver(Drawing), align, kind, props, true);
            Assert.Equal(sheet.Select(r => string.Join(";", r)), table.Select(r => string.Join(";", r)));
            return sheet;
        }

        static string F(double v) => v.ToString("0.00", Inv);
        static string Sta(double s) { s = Math.Round(s, 2); return Math.Floor(s / 100).ToString(Inv) + "+" + (s - Math.Floor(s / 100) * 100).ToString("00.00", Inv); }

        // Point of Trace at station s, from its geometry.
        static (double X, double Y) At(double s)
        {
            if (s <= Ends[1]) return (s, 0);
            if (s <= Ends[2]) { double a = -Math.PI / 2 + (s - Ends[1]) / R; return (100 + R * Math.Cos(a), 100 + R * Math.Sin(a)); }
            if (s <= Ends[3]) return (200, 100 + s - Ends[2]);
            if (s <= Ends[4]) { double a = Math.PI - (s - Ends[3]) / R; return (300 + R * Math.Cos(a), 200 + R * Math.Sin(a)); }
            return (300 + s - Ends[4], 300);
        }

        [Fact]
        public void ByElementsGivesEachElementsTypeLengthRadiusAndStations()
        {
            var rows = BothOutputs("Trace", 0, "Тип элемента", "Длина", "Радиус", "Начальный пикет", "Конечный пикет");
            var expected = Enumerable.Range(0, 5).Select(i => new[]
            {
                i % 2 == 0 ? "прямая" : "кривая", F(Ends[i + 1] - Ends[i]), i % 2 == 0 ? "" : F(R), Sta(Ends[i]), Sta(Ends[i + 1])
            });
            Assert.Equal(expected.Select(r => string.Join(";", r)), rows.Select(r => string.Join(";", r)));
        }

        [Fact]
        public void ByPointsEvery20mGivesStationsCoordinatesRadiusAndProfileElevationWhereTheProfileReaches()
        {
            var rows = BothOutputs("Trace", 1, "Тип точки", "Пикет", "Восточное положение", "Северное положение", "Радиус", "Отметка профиля");
            var stations = Enumerable.Range(0, 31).Select(i => 20.0 * i).Concat(Ends.Skip(1)).Distinct().OrderBy(s => s).ToList();
            Assert.Equal(stations.Select(Sta), rows.Select(r => r[1]));
            Assert.Equal(stations.Select(s => s == 0 ? "НТ" : s == Ends[5] ? "КТ" : s == Ends[1] || s == Ends[3] ? "НК" : s == Ends[2] || s == Ends[4] ? "КК" : "ПК"),
                rows.Select(r => r[0]));
            for (int i = 0; i < stations.Count; i++)
            {
                double s = stations[i];
                Assert.Equal(new[] { F(At(s).X), F(At(s).Y) }, rows[i].Skip(2).Take(2));
                if (!Ends.Contains(s))
                    Assert.Equal((s > Ends[1] && s < Ends[2]) || (s > Ends[3] && s < Ends[4]) ? F(R) : "", rows[i][4]);
                // the profile runs from 0 (100 m) to 300 (106 m): no elevation beyond it
                Assert.Equal(s <= 300 ? F(100 + 6 * s / 300) : "", rows[i][5]);
            }
        }

        [Fact]
        public void ByPIsGivesNumberStationPointDeflectionSideRadiusTangentsAndStraightBefore()
        {
            var rows = BothOutputs("Trace", 2, "Номер вершины угла поворота", "Пикет вершины", "Восточное положение вершины",
                "Северное положение вершины", "Угол поворота", "Направление", "Радиус кривой", "Тангенс 1", "Тангенс 2",
                "Биссектриса", "Домер", "Длина прямой вставки до предыдущей вершины");
            double t = R * Math.Tan(Math.PI / 4), b = R / Math.Cos(Math.PI / 4) - R, d = 2 * t - A;
            // the tangents of the first curve meet at (200,0), of the second at (200,300)
            var expected = new[]
            {
                new[] { "0", Sta(0), F(0), F(0), "", "", "", "", "", "", "", "" },
                new[] { "1", Sta(Ends[1] + t), F(200), F(0), "90° 00' 00.00''", "лево", F(R), F(t), F(t), F(b), F(d), F(100) },
                new[] { "2", Sta(Ends[3] + t), F(200), F(300), "90° 00' 00.00''", "право", F(R), F(t), F(t), F(b), F(d), F(100) },
                new[] { "3", Sta(Ends[5]), F(400), F(300), "", "", "", "", "", "", "", "" },
            };
            Assert.Equal(expected.Select(r => string.Join(";", r)), rows.Select(r => string.Join(";", r)));
            // two lines meeting with no curve: the turn is signed (left positive) and its side agrees with a curve's
            Assert.Equal(new[] { "45° 00' 00.00'';лево", "-45° 00' 00.00'';право" },
                BothOutputs("T4", 2, "Угол поворота", "Направление").Skip(1).Take(2).Select(r => string.Join(";", r)));
        }

        [Fact]
        public void ByPIsOfASpiralCurveMeasuresTheTangentsToTheSpiralEnds()
        {
            var rows = Report(new HostDriver(Drawing), "Spiral", 2, new[] { "Пикет вершины", "Восточное положение вершины",
                "Северное положение вершины", "Тангенс 1", "Тангенс 2", "Биссектриса", "Домер", "Длина прямой вставки до предыдущей вершины" }, true);
            // the tangents y = 0 (from the spiral start (100,0)) and the last line from (211.718523,59.239780) at 60 degrees
            double ex = 211.718523, ey = 59.239780, dir = Math.PI / 3;
            double pix = ex - ey / Math.Tan(dir), t1 = pix - 100, t2 = Math.Sqrt(Math.Pow(ex - pix, 2) + ey * ey);
            double cx = 119.973363, cy = 100.665715;                                   // arc centre, arc from (139.840296,2.659057)
            double arcDelta = Math.Atan2(42.269679 - cy, 201.151581 - cx) - Math.Atan2(2.659057 - cy, 139.840296 - cx);
            double b = Math.Sqrt(Math.Pow(pix - cx, 2) + cy * cy) - R, d = t1 + t2 - (40 + R * arcDelta + 20);
            Assert.Equal(new[] { Sta(100 + t1), F(pix), F(0), F(t1), F(t2), F(b), F(d), F(100) }, rows[1]);
        }

        [Fact]
        public void TheAutomaticRangeKeepsTheLastElementWhenTheEndStationTextRoundsDown()
        {
            var rows = Report(new HostDriver(Drawing), "Spiral", 0, new[] { "Тип элемента" }, true);
            Assert.Equal(new[] { "прямая", "переходная", "кривая", "переходная", "прямая" }, rows.Select(r => r[0]));
            // picked in the drawing, though not its site's first alignment
            Assert.Equal(rows, Report(new HostDriver(Drawing), "Spiral", 0, new[] { "Тип элемента" }, true, pick: true));
        }

        // No alignment stands without a site here, so the site-less entry the alignment and profile panels open with gives
        // none: a station typed in the manual range stays as typed.
        [Fact]
        public void AStationTypedWhileNoAlignmentIsSelectedStaysAsTyped()
        {
            var typed = new List<string>();
            new HostDriver(Drawing).Run("QUATALIA", new string[0], f =>
            {
                foreach (var panel in new[] { "linklabel_alignment_LinkClicked", "linklabel_profile_LinkClicked" })
                {
                    Call(f, panel, null, null);
                    var p = Panel(f);
                    Get<RadioButton>(p, "rb_stationmanual").Checked = true;
                    foreach (var tb in new[] { "tb_startstation", "tb_endstation" })
                    {
                        Get<TextBox>(p, tb).Text = "20";
                        try { Call(p, tb + "_Leave", null, null); } catch (Exception e) { typed.Add(e.InnerException.Message); }
                        typed.Add(Get<TextBox>(p, tb).Text);
                    }
                }
                f.Close();
            });
            Assert.Equal(new[] { "20", "20", "20", "20" }, typed);
        }

        [Fact]
        public void OkIsRefusedWithoutColumnsAndWithAStepOfZero()
        {
            // (an empty report name: StartTests)
            var cases = new[]
            {
                (new string[0], "20", "В таблице отсутствуют столбцы!"),
                (new[] { "Пикет" }, "0", "Значение интервала имеет неверный формат, введите число!"),
            };
            foreach (var (props, step, warning) in cases)
            {
                var h = new HostDriver(Drawing);
                var before = h.Session.ListText();
                var rows = Report(h, "Trace", 1, props, false, step);
                Assert.Contains(h.Windows, w => w.Contains(warning));
                Assert.Empty(rows);
                Assert.Equal(before, h.Session.ListText());
            }
        }
    }
}
