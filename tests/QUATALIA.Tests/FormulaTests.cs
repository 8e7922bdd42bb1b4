using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using static QUATALIA.Tests.HostDriver;

namespace QUATALIA.Tests
{
    // User formulas through QUATALIA's formulas link: FormulaDialog -> FormulaComposerDialog -> OK writes QUATALIA_Formulas.xml
    // beside the plug-in, and the formulas are columns of the reports. formula.txt: "Road" = line 100 m, left arc R100 of
    // 90 degrees, line 100 m; profile "Road FG" with PVIs 0/100, 150/106 (a parabola of 60 m), 350/96.
    [Collection("Windows")]
    public class FormulaTests
    {
        const string Drawing = "tests/QUATALIA.Tests/formula.txt";
        /// <summary>
        /// The dialog writes to this path, which is the directory of the assembly's CodeBase; the
        /// tests write this file, read it back and delete it.
        /// </summary>
        static readonly string Xml = Path.Combine(Path.GetDirectoryName(new Uri(typeof(MainClass).Assembly.CodeBase).LocalPath), "QUATALIA_Formulas.xml");
        /// <summary>
        /// The arc has R100 and turns 90 degrees, so its length is 100 * pi / 2 = 50 pi, about
        /// 157.08 m.
        /// </summary>
        static readonly double[] Lengths = { 100, 50 * Math.PI, 100 };
        /// <summary>
        /// The grades come from the PVIs: (106 - 100) / 150 = 0.04 and (96 - 106) / 200 = -0.05.
        /// The 60 m parabola is centred on the PVI at 150, so it runs from 120 to 180.
        /// </summary>
        const double G1 = 0.04, G2 = -0.05, Bvc = 120, Evc = 180, L = 60;
        /// <summary>
        /// The outgoing tangent is anchored at the PVI (150, 106). For example, at 150 the parabola
        /// gives 106 - 0.09 * 900 / 120 = 105.325, and at 180 both branches give 104.5.
        /// </summary>
        static double Z(double s) => s <= Bvc ? 100 + G1 * s : s >= Evc ? 106 + G2 * (s - 150) : 100 + G1 * s + (G2 - G1) * (s - Bvc) * (s - Bvc) / (2 * L);
        /// <summary>
        /// Invariant culture, so an expected NaN becomes the same "NaN" text a cell without a value
        /// holds.
        /// </summary>
        static string F(double v) => v.ToString("0.0000", CultureInfo.InvariantCulture);


        // A fresh shared collection, as after a new start of the host.
        static void Restart() => typeof(MainClass).Assembly.GetType("QUATALIA.MainDialog").GetField("formulas", BindingFlags.Static | BindingFlags.NonPublic)
            .SetValue(null, Activator.CreateInstance(typeof(MainClass).Assembly.GetType("QUATALIA.FormulaCollectionClass")));

        // Answers a FormulaComposerDialog with a name and an expression and OK; a composer that refuses is cancelled.
        static Action<Form> Compose(string name, string expr) => c =>
        {
            // The composer is reached through reflection, so a fault thrown in its handler arrives
            // wrapped in TargetInvocationException.
            Get<TextBox>(c, "tb_name").Text = name;
            Get<TextBox>(c, "tb_formula").Text = expr;
            try { Call(c, "btn_ok_Click", null, null); } catch (TargetInvocationException) { }   // a fault is seen by the asserts
            // A composer left without OK is cancelled and closed so the driver can go on to the
            // next window in its list.
            if (c.DialogResult != DialogResult.OK) { c.DialogResult = DialogResult.Cancel; c.Close(); }
        };
        /// <summary>
        /// Cancels any window. A FormulaDialog closed this way does not write the XML file.
        /// </summary>
        static readonly Action<Form> Dismiss = x => { x.DialogResult = DialogResult.Cancel; x.Close(); };

        // Selects object (0 alignment, 1 profile) and report type in FormulaDialog and presses Create.
        static void Create(Form d, int obj, int type)
        {
            Get<ComboBox>(d, "cb_object").SelectedIndex = obj;
            Get<ComboBox>(d, "cb_reporttype").SelectedIndex = type;
            Call(d, "button_create_Click", null, null);
        }

        // QUATALIA -> formulas link -> FormulaDialog answered by `dialog`; the windows it opens answered by `more` in order.
        static HostDriver Formulas(Action<Form> dialog, params Action<Form>[] more)
        {
            var h = new HostDriver(Drawing);
            // The first action opens the formulas link and closes the main dialog; the
            // FormulaDialog that follows is answered by `dialog`.
            h.Run("QUATALIA", new string[0], new Action<Form>[] { f => { Call(f, "linkLabel_formulas_LinkClicked", null, null); f.Close(); }, dialog }
                .Concat(more).ToArray());
            // The host is returned so a test can read the titles and texts of the windows it
            // showed.
            return h;
        }

        // QUATALIA -> alignment (panel 0) or profile (panel 1) report of a type with columns ("name@precision") to the
        // stand-in Excel, every 50 m; returns the data rows of the printed sheet and the names the property list offered.
        static List<string[]> Report(int panel, int type, out string[] offered, params string[] columns)
        {
            var console = Console.Out; var sw = new StringWriter();
            string[] names = null;
            Exception error = null;
            Console.SetOut(sw);
            try
            {
                new HostDriver(Drawing).Run("QUATALIA", new[] { "0,0" }, f =>
                {
                  // Any fault is held in `error` and rethrown only once the host run is over and
                  // the console is restored.
                  try
                  {
                    if (panel == 1) Call(f, "linklabel_profile_LinkClicked", null, null);
                    var p = Panel(f);
                    // The alignment panel names its site list cb_sites and the profile panel names
                    // it cb_site.
                    Get<ComboBox>(p, panel == 0 ? "cb_sites" : "cb_site").SelectedItem = "Site F";
                    if (panel == 0) Get<ComboBox>(p, "cb_alignments").SelectedItem = "Road";
                    Get<ComboBox>(p, "cb_reporttype").SelectedIndex = type;
                    Get<TextBox>(p, "tb_interval").Text = "50";
                    // The offered names are read before any column is added, so they show which
                    // saved formulas the panel loaded for this report type.
                    names = Items(Get<ComboBox>(p, "cb_properties"));
                    var dgv = Get<DataGridView>(p, "dgv_table");
                    foreach (var c in columns)
                    {
                        var parts = c.Split('@');
                        if (!names.Contains(parts[0])) throw new Exception(parts[0] + " is not offered");
                        Get<ComboBox>(p, "cb_properties").SelectedItem = parts[0];
                        Call(p, "button_add_Click", null, null);
                        // The precision is written to row 2 in the alignment panel and in the
                        // profile's type 0 report, and to row 3 otherwise, always in the column
                        // just added.
                        if (parts.Length > 1) dgv.Rows[panel == 0 || type == 0 ? 2 : 3].Cells[dgv.ColumnCount - 1].Value = parts[1];
                    }
                    Get<RadioButton>(p, "rb_outexcel").Checked = true;
                    Get<TextBox>(f, "tb_reportname").Text = "Отчет";
                    Get<Button>(f, "btn_ok").PerformClick();
                  }
                  catch (Exception e) { error = e; }
                  f.Close();
                });
            }
            finally { Console.SetOut(console); }
            if (error != null) throw error;
            offered = names;
            // Only the grid lines starting with "|" are kept. The title and header rows are
            // skipped, and the outer bars are stripped before the cells are split.
            return sw.ToString().Split('\n').Where(l => l.StartsWith("|")).Skip(2)
                .Select(l => l.Trim().Trim('|').Split('|').Select(x => x.Trim()).ToArray()).ToList();
        }

        /// <summary>
        /// Whole tables are compared as one string so a mismatch shows every row.
        /// </summary>
        static string Rows(IEnumerable<IEnumerable<string>> rows) => string.Join("\n", rows.Select(r => string.Join(" ; ", r)));

        [Fact]
        public void FormulasMadeInTheDialogAreSavedReadBackAfterARestartAndGiveTheirReportColumnsPerRow()
        {
            try
            {
                Formulas(d =>
                {
                    // The six presses are answered in order: Ф1 and Лишняя for alignment elements,
                    // Ф2 for profile type 0, Ф3 for profile type 1, Ф4 for alignment type 2 and Ф5
                    // for profile type 0.
                    Create(d, 0, 0);
                    Create(d, 0, 0);
                    Get<ListBox>(d, "lb_functions").SelectedIndex = 1;                 // "Лишняя" is deleted again
                    Call(d, "button_delete_Click", null, null);
                    Create(d, 1, 0);
                    Create(d, 1, 1);
                    Create(d, 0, 2);
                    Create(d, 1, 0);
                    Get<Button>(d, "btn_ok").PerformClick();
                },
                    Compose("Ф1", "АБС([Длина]*2+1)/3"),
                    Compose("Лишняя", "[Длина]"),
                    Compose("Ф2", "МАКС([Начальная отметка]-100,[Конечная отметка]-100)*2+1"),
                    Compose("Ф3", "МИН([Отметка],103)-[Пикет]/50"),
                    Compose("Ф4", "[Угол поворота]*2"),
                    Compose("Ф5", "[Уклон]*100"));
                Assert.True(File.Exists(Xml));
                // After this the reports can only find the formulas through the XML file.
                Restart();

                var rows = Report(0, 0, out var offered, "Длина@0.0000", "Ф1@0.0000");
                Assert.Contains("Ф1", offered);
                Assert.DoesNotContain("Лишняя", offered);
                // For the first line, Ф1 = |100 * 2 + 1| / 3 = 67.0000.
                Assert.Equal(Rows(Lengths.Select(l => new[] { F(l), F((l * 2 + 1) / 3) })), Rows(rows));

                // the start and end PIs have no deflection; the arc turns 90 degrees left
                rows = Report(0, 2, out offered, "Ф4@0.0000");
                // Ф4 doubles the deflection, and a 90 degree turn gives pi, so the deflection
                // reaches formulas in radians.
                Assert.Equal(new[] { double.NaN, Math.PI, double.NaN }.Select(F), rows.Select(r => r[0]));

                rows = Report(1, 0, out offered, "Начальная отметка@0.0000", "Конечная отметка@0.0000", "Ф2@0.0000", "Ф5@0.0000");
                // Ф1 belongs to alignments and Ф3 to profile type 1, so only Ф2 and Ф5 are offered
                // here.
                Assert.Equal(new[] { "Ф2", "Ф5" }, offered.Intersect(new[] { "Ф1", "Ф2", "Ф3", "Ф5" }));
                var ends = new[] { (0.0, Bvc), (Bvc, Evc), (Evc, 350.0) };
                var grades = new[] { G1 * 100, double.NaN, G2 * 100 };                   // a tangent's grade; the parabola has none
                // For the first tangent, from 0 to 120, the elevations are 100 and 104.8, Ф2 =
                // max(0, 4.8) * 2 + 1 = 10.6 and Ф5 = 0.04 * 100 = 4.
                Assert.Equal(Rows(ends.Select((e, i) => new[] { F(Z(e.Item1)), F(Z(e.Item2)), F(Math.Max(Z(e.Item1) - 100, Z(e.Item2) - 100) * 2 + 1), F(grades[i]) })),
                    Rows(rows));

                rows = Report(1, 1, out offered, "Отметка@0.0000", "Ф3@0.0000");
                Assert.Contains("Ф3", offered);
                var stations = new[] { 0, 50, 100, Bvc, 150, Evc, 200, 250, 100 + 50 * Math.PI, 300, 350 };   // and the arc's end
                // At 150, for example, Ф3 = min(105.325, 103) - 150 / 50 = 100.
                Assert.Equal(Rows(stations.Select(s => new[] { F(Z(s)), F(Math.Min(Z(s), 103) - s / 50) })), Rows(rows));
            }
            finally { File.Delete(Xml); Restart(); }
        }

        [Fact]
        public void TheComposerRefusesAnEmptyOrTakenNameAndAnExpressionItCannotRead()
        {
            string[] listed = null;
            try
            {
                var h = Formulas(d =>
                {
                    // The seven presses open the seven composers that follow in order; of those,
                    // only Ф1 is accepted.
                    for (int i = 0; i < 7; i++) Create(d, 0, 0);
                    listed = Get<ListBox>(d, "lb_functions").Items.Cast<object>().Select(x => x.ToString()).ToArray();
                    Dismiss(d);
                },
                    Compose("", "[Длина]*2"), Dismiss,
                    Compose("Длина", "[Длина]*2"), Dismiss,
                    Compose("Ф1", "[Длина]*2"),
                    Compose("ф1", "[Длина]*3"), Dismiss,
                    Compose("Ф2", "[Нечто]*2"), Dismiss,
                    Compose("Ф3", "[Длина]+abc"), Dismiss,
                    Compose("Ф4", "([Длина]*2+1)/3"), Dismiss);
                // "ф1" is refused as taken although it differs from "Ф1" only in case.
                Assert.Equal(new[] { "Ф1" }, listed);
                var messages = h.Windows.Where(w => !w.StartsWith("FormulaComposerDialog") && !w.StartsWith("FormulaDialog") && !w.StartsWith("MainDialog")).ToList();
                Assert.Equal(6, messages.Count);
                Assert.Contains("Свойство с введенным именем существует!", messages[1]);
                Assert.Contains("Пользовательское выражение с введенным именем существует!", messages[2]);
                Assert.False(File.Exists(Xml));                                            // the formula dialog was cancelled
            }
            finally { File.Delete(Xml); Restart(); }
        }

        // FormulaDialog offers no corridor formulas, but those of a hand-written file are read, and kept when the dialog saves.
        [Fact]
        public void ACorridorFormulaReadFromTheFileGivesItsColumnPerStation()
        {
            // Builds one FormulaItemClass element; `sub` carries the nested SubItem1 and SubItem2
            // that hold a function's arguments.
            string It(string type, int id, double v = 0, string sub = "") =>
                $"<FormulaItemClass><ItemType>{type}</ItemType><ItemID>{id}</ItemID><Value>{v}</Value>{sub}</FormulaItemClass>";
            // МАКС([Пикет]*2,1)+3*2/4
            File.WriteAllText(Xml, "<?xml version=\"1.0\"?><FormulaCollectionClass><Corridors><ByStations><FormulaClass><ID>31</ID><Name>К1</Name><Items>"
                + It("Function", 8, 0, "<SubItem1>" + It("Property", 1) + It("Operator", 3) + It("Value", 0, 2) + "</SubItem1><SubItem2>" + It("Value", 0, 1) + "</SubItem2>")
                + It("Operator", 1) + It("Value", 0, 3) + It("Operator", 3) + It("Value", 0, 2) + It("Operator", 4) + It("Value", 0, 4)
                + "</Items></FormulaClass></ByStations></Corridors></FormulaCollectionClass>");
            Formulas(d => Get<Button>(d, "btn_ok").PerformClick());                      // the formula dialog saves the file again
            var console = Console.Out; var sw = new StringWriter();
            Exception error = null;
            Console.SetOut(sw);
            try
            {
                new HostDriver(Drawing).Run("QUATALIA", new[] { "0,0" }, f =>
                {
                    try
                    {
                        Call(f, "linklabel_corridor_LinkClicked", null, null);
                        var p = Panel(f);
                        Get<ComboBox>(p, "cb_corridors").SelectedItem = "Way";
                        Get<ComboBox>(p, "cb_baselines").SelectedIndex = 0;
                        // Only the corridor's first region is reported.
                        Get<CheckedListBox>(p, "chlb_regions").SetItemChecked(0, true);
                        Get<ComboBox>(p, "cb_assembly").SelectedItem = "Lane";
                        Get<ComboBox>(p, "cb_subassembly").SelectedItem = "LaneRight";
                        Get<ComboBox>(p, "cb_property").SelectedItem = "К1";
                        Call(p, "button_add_Click", null, null);
                        Get<RadioButton>(p, "rb_outexcel").Checked = true;
                        Get<TextBox>(f, "tb_reportname").Text = "Отчет";
                        Get<Button>(f, "btn_ok").PerformClick();
                    }
                    catch (Exception e) { error = e; }
                    f.Close();
                });
            }
            finally { Console.SetOut(console); File.Delete(Xml); Restart(); }
            if (error != null) throw error;
            // With a single column, the whole trimmed row is that column's cell.
            var rows = sw.ToString().Split('\n').Where(l => l.StartsWith("|")).Skip(2).Select(l => l.Trim().Trim('|').Trim()).ToList();
            // К1 = max(2s, 1) + 3 * 2 / 4 = max(2s, 1) + 1.5. At 50 this gives 101.5, and at 0 it
            // gives 2.5 because the 1 wins.
            Assert.Equal(new[] { 0.0, 50, 100 }.Select(s => (Math.Max(s * 2, 1) + 1.5).ToString("0.00")), rows);
        }
    }
}
