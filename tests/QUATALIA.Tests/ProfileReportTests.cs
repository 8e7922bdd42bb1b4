/*
 * Checks the profile report of the QUATALIA command against values computed here from the known
 * geometry of profile.txt. Each test opens the drawing through HostDriver. The private Report
 * helper then works the dialog: it switches to the profile panel, fills site, report type and
 * columns, sets the output and the name, and presses OK. The report comes back either from the
 * printed Excel grid or from the newest drawing table. AssertReport compares it with rows built
 * from Z, G, Sta and F.
 */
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
    /// <summary>
    /// Running one at a time matters because the tests share the process's open forms and swap
    /// Console.Out, so two running at once would answer or read each other's windows.
    /// </summary>
    [Collection("Windows")]
    public class ProfileReportTests
    {
        // profile.txt: alignment "Axis" from 1000,2000 along (0.6, 0.8), 300 m; profile "FG" with these PVIs and a symmetric
        // parabola of length L at the middle one. Expected values come from the parabola formulas below.
        const double S0 = 20, Z0 = 100, S1 = 140, Z1 = 106, L = 80, S2 = 280.004, Z2 = 99;
        /// <summary>
        /// G1 = 6/120 = 0.05 and G2 = -7/140.004 ≈ -0.049998, and the curve runs from Bvc = 100 to
        /// Evc = 180, centred on the middle PVI.
        /// </summary>
        static readonly double G1 = (Z1 - Z0) / (S1 - S0), G2 = (Z2 - Z1) / (S2 - S1), Bvc = S1 - L / 2, Evc = S1 + L / 2;
        /// <summary>
        /// Inside the curve the elevation is Z(Bvc) plus G1·x plus (G2-G1)x²/2L, with x measured
        /// from Bvc; at x = L this equals the outgoing tangent's elevation, so the pieces join.
        /// </summary>
        static double Z(double s) => s <= Bvc ? Z0 + G1 * (s - S0) : s >= Evc ? Z1 + G2 * (s - S1) : Z(Bvc) + G1 * (s - Bvc) + (G2 - G1) * (s - Bvc) * (s - Bvc) / (2 * L);
        /// <summary>
        /// This is the derivative of Z, so the grade changes linearly from G1 to G2 across the
        /// curve.
        /// </summary>
        static double G(double s) => s <= Bvc ? G1 : s >= Evc ? G2 : G1 + (G2 - G1) * (s - Bvc) / L;
        /// <summary>
        /// For example 140 gives "1+40.00", and 280.004 gives "2+80.00".
        /// </summary>
        static string Sta(double s) => Math.Floor(s / 100) + "+" + (s % 100).ToString("00.00", CultureInfo.InvariantCulture);
        /// <summary>
        /// Four decimals match the 0.0000 precision given to the numeric columns.
        /// </summary>
        static string F(double v) => v.ToString("0.0000");


        // QUATALIA -> profile panel -> site, alignment, profile -> report type (0 by elements, 1 by PVIs) -> columns
        // ("property" or "property@precision") -> output -> OK (a table is placed at 0,0). Returns the report as the output
        // holds it: the Excel sheet's printed grid or the drawing table's cells, title row first.
        static List<string[]> Report(HostDriver h, int type, bool excel, Action<Control> more, params string[] columns)
        {
            return h.Report(excel, f =>
            {
                // Panel is read only after the switch so that it returns the profile panel.
                Call(f, "linklabel_profile_LinkClicked", null, null);
                var p = Panel(f);
                Get<ComboBox>(p, "cb_site").SelectedItem = "Site P";
                Get<ComboBox>(p, "cb_reporttype").SelectedIndex = type;
                var dgv = Get<DataGridView>(p, "dgv_table");
                foreach (var c in columns)
                {
                    var parts = c.Split('@');
                    Get<ComboBox>(p, "cb_properties").SelectedItem = parts[0];
                    Call(p, "button_add_Click", null, null);
                    // The precision goes into the column just added, in the grid row that holds
                    // precision for this report type: row 2 by elements, row 3 by PVIs.
                    if (parts.Length > 1) dgv.Rows[type == 0 ? 2 : 3].Cells[dgv.ColumnCount - 1].Value = parts[1];
                }
                // Settings a test adds run after the columns are in and before the output choice
                // and OK.
                more?.Invoke(p);
                Get<RadioButton>(p, excel ? "rb_outexcel" : "rb_outacad").Checked = true;
                Get<TextBox>(f, "tb_reportname").Text = "Профиль";
                Get<Button>(f, "btn_ok").PerformClick();
                f.Close();
            });
        }

        // Title, header names, then the rows; a null expected cell is not checked.
        static void AssertReport(List<string[]> seen, string[] columns, List<string[]> rows)
        {
            // Row 0 holds the report name set in the step, and row 1 holds the headers without
            // their "@precision" suffix.
            Assert.Equal("Профиль", seen[0][0]);
            Assert.Equal(columns.Select(c => c.Split('@')[0]), seen[1]);
            // Rows are compared as joined strings so a failure shows whole rows. A null expected
            // cell becomes "*" on both sides and so always matches, and a different row count
            // still fails.
            Assert.Equal(rows.Select(r => string.Join(" ; ", r.Select(x => x ?? "*"))),
                seen.Skip(2).Select((r, i) => string.Join(" ; ", r.Select((x, j) => i < rows.Count && j < rows[i].Length && rows[i][j] == null ? "*" : x))));
        }

        [Fact]
        public void ByElementsGivesEachElementsStationsElevationsGradesAndKToExcelAndToADrawingTable()
        {
            var cols = new[] { "Тип элемента", "Начальный пикет", "Конечный пикет", "Начальная отметка@0.0000", "Конечная отметка@0.0000",
                "Уклон@0.0000", "Входящий уклон@0.0000", "Исходящий уклон@0.0000", "Значение К@0.0000",
                "Пикет верхней/нижней точки кривой", "Отметка верхней/нижней точки кривой@0.0000" };
            // The high point is where G(s) = 0: s = 100 + 0.05·80/0.099998 ≈ 140.0008, just past
            // the PVI because G2 is slightly flatter than -G1.
            double top = Bvc - G1 * L / (G2 - G1);
            // The rows are tangent, curve, tangent. Tangents leave the curve cells empty and the
            // curve leaves the single grade empty; K = 80/|100·(-0.099998)| ≈ 8.0002.
            var rows = new List<string[]>
            {
                new[] { "прямая", Sta(S0), Sta(Bvc), F(Z(S0)), F(Z(Bvc)), F(G1), "", "", "", "", "" },
                new[] { "кривая", Sta(Bvc), Sta(Evc), F(Z(Bvc)), F(Z(Evc)), "", F(G1), F(G2), F(L / Math.Abs(100 * (G2 - G1))), Sta(top), F(Z(top)) },
                new[] { "прямая", Sta(Evc), Sta(S2), F(Z(Evc)), F(Z(S2)), F(G2), "", "", "", "", "" },
            };
            var h = new HostDriver("tests/QUATALIA.Tests/profile.txt");
            // the Excel report's profile is picked in the drawing with the panel's pick button: its handle answers the prompt
            var handle = h.Session.Database.AllObjects.OfType<Autodesk.Civil.DatabaseServices.Profile>().Single().Handle.ToString();
            string said = null;
            AssertReport(Report(h, 0, true, p =>
            {
                var before = h.Output.ToString().Length;
                // The pick button prompts for an entity, and the profile's handle is fed as that
                // answer.
                Autodesk.AutoCAD.ApplicationServices.HostServices.Input = new StringReader(handle);
                Call(p, "button_pickprofile_Click", null, null);
                // Only the output written during the pick is kept, so the prompt and the echoed
                // handle can be checked.
                said = h.Output.ToString().Substring(before);
            }, cols), cols, rows);
            Assert.Matches(@"Выберите профиль:\s*" + handle + @"\s*$", said);
            // The same report sent to a drawing table, without the pick, must give the same rows.
            AssertReport(Report(h, 0, false, null, cols), cols, rows);
            // The placed table also appears in the session's listing of the drawing.
            Assert.Contains("| прямая | " + Sta(S0), h.Session.ListText());
        }

        [Fact]
        public void ByPVIsEvery20mGivesStationsElevationsGradesAndThePVIRowsTheirCurveValues()
        {
            var cols = new[] { "Тип точки", "Пикет", "Отметка@0.0000", "Уклон@0.0000", "Входящий уклон@0.0000", "Исходящий уклон@0.0000",
                "Изменение уклона@0.0000", "Радиус@0.0000", "Длина кривой@0.0000", "Восточное положение точки трассы", "Северное положение точки трассы" };
            var pvis = new[] { S0, S1, S2 };
            // The set drops the duplicates at 20, 100, 140 and 180. It keeps both 280 and 280.004,
            // which both print as 2+80.00.
            var stations = new SortedSet<double>(pvis) { Bvc, Evc };
            for (double s = S0; s < S2; s += 20) stations.Add(s);
            var rows = stations.Select(s =>
            {
                // The grade cell is empty at PVIs. They carry the incoming grade (except the
                // first) and the outgoing grade (except the last) instead.
                bool pvi = pvis.Contains(s), curve = s == S1;
                // Radius L/|G2-G1| ≈ 800 and length 80 appear only at the middle PVI; other PVIs
                // leave them empty, and null leaves them unchecked on plain stations. Easting and
                // northing grow by 0.6 and 0.8 per metre from 1000,2000.
                return new[] { pvi ? "ТВП" : s == Bvc ? "НВК" : s == Evc ? "КВК" : "ПК", Sta(s), F(Z(s)), pvi ? "" : F(G(s)),
                    pvi && s != S0 ? F(s == S1 ? G1 : G2) : "", pvi && s != S2 ? F(s == S0 ? G1 : G2) : "", curve ? F(G2 - G1) : "",
                    pvi ? (curve ? F(L / Math.Abs(G2 - G1)) : "") : null, pvi ? (curve ? F(L) : "") : null,
                    (1000 + 0.6 * s).ToString("0.00"), (2000 + 0.8 * s).ToString("0.00") };
            }).ToList();
            var h = new HostDriver("tests/QUATALIA.Tests/profile.txt");
            string start = null;
            // The start station is read before anything is changed, to see the automatic range.
            AssertReport(Report(h, 1, true, p => { start = Get<TextBox>(p, "tb_startstation").Text; Get<TextBox>(p, "tb_interval").Text = "20"; }, cols), cols, rows);
            Assert.Equal(Sta(S0), start);                                                // the automatic range starts where the profile does
            AssertReport(Report(h, 1, false, p => Get<TextBox>(p, "tb_interval").Text = "20", cols), cols, rows);
        }

        [Fact]
        public void AManualRangeKeepsOnlyTheElementsWhollyInsideItAndThePointsInsideIt()
        {
            var h = new HostDriver("tests/QUATALIA.Tests/profile.txt");
            var seen = Report(h, 0, true, p =>
            {
                Get<RadioButton>(p, "rb_stationmanual").Checked = true;
                Get<TextBox>(p, "tb_startstation").Text = "0+50";
                Get<TextBox>(p, "tb_endstation").Text = "2+90";
            }, "Начальный пикет", "Конечный пикет");
            // Only the curve (1+00 to 1+80) and the last tangent (1+80 to 2+80) lie wholly inside
            // 0+50 to 2+90; the first tangent starts at 0+20 and is dropped.
            Assert.Equal(new[] { Sta(Bvc) + " " + Sta(Evc), Sta(Evc) + " " + Sta(S2) }, seen.Skip(2).Select(r => string.Join(" ", r)));
            // by PVIs every 20 m from 0+50 to 1+50: the steps start at 0+50, and the curve's end at 1+80 is left out
            seen = Report(h, 1, true, p =>
            {
                Get<TextBox>(p, "tb_interval").Text = "20";
                Get<RadioButton>(p, "rb_stationmanual").Checked = true;
                Get<TextBox>(p, "tb_startstation").Text = "0+50";
                Get<TextBox>(p, "tb_endstation").Text = "1+50";
            }, "Тип точки", "Пикет");
            // These are steps of 0+50 plus 20k merged with the curve start at 1+00 and the PVI at
            // 1+40, with no row at the range's end, 1+50.
            Assert.Equal(new[] { "ПК 0+50.00", "ПК 0+70.00", "ПК 0+90.00", "НВК 1+00.00", "ПК 1+10.00", "ПК 1+30.00", "ТВП 1+40.00" },
                seen.Skip(2).Select(r => string.Join(" ", r)));
        }

        [Fact]
        public void OkWithoutColumnsWarnsAndProducesNothing()
        {
            var h = new HostDriver("tests/QUATALIA.Tests/profile.txt");
            var before = h.Session.ListText();
            // With no columns no Excel grid lines are printed, so the report is empty.
            Assert.Empty(Report(h, 0, true, null));
            // HostDriver records the warning window and then cancels it, since no step is left.
            Assert.Contains(h.Windows, w => w.Contains("В таблице отсутствуют столбцы!"));
            Assert.Equal(before, h.Session.ListText());
        }
    }
}
