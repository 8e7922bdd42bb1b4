using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Xunit;
using static QUATALIA.Tests.HostDriver;

namespace QUATALIA.Tests
{
    // Report templates: MainDialog's Save writes the panel's settings through a SaveFileDialog, Open reads them back
    // through an OpenFileDialog. template.txt: site "Site T" with "Left" and "Main" (profiles "Main EG", "Main FG",
    // "Main TOP"), a siteless "Free", corridor "C1" (one baseline) and "C2" (Baseline (1) on Left, Baseline (2) on Main).
    [Collection("Windows")]
    public class TemplateTests : IDisposable
    {
        const string Drawing = "tests/QUATALIA.Tests/template.txt";
        readonly string dir = Path.Combine(Path.GetTempPath(), "quatalia-templates-" + Guid.NewGuid().ToString("N"));

        public TemplateTests() => Directory.CreateDirectory(dir);
        public void Dispose() => Directory.Delete(dir, true);


        // Answers a Save/OpenFileDialog: under Mono its window is a form whose owner is the FileDialog; the file name is set
        // and the window closed with OK (Mono's closing handler, which would turn a plain close into Cancel, told to stand by).
        static Action<Form> FileAnswer(string path) => d =>
        {
            var fd = (FileDialog)Get<object>(d, "owner");
            fd.FileName = path;
            typeof(FileDialog).GetField("disable_form_closed_event", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(fd, true);
            d.DialogResult = DialogResult.OK;
        };

        // Picks an item of a SelectorDialog and presses OK; the offered items are kept in `offered`.
        static Action<Form> Choose(string item, List<string> offered) => d =>
        {
            var lb = Get<ListBox>(d, "lb_list");
            offered.AddRange(lb.Items.Cast<object>().Select(i => i.ToString()));
            lb.SelectedItem = item;
            d.AcceptButton.PerformClick();
        };

        // The named controls (and fields) of a panel as text: combo selections, texts, checks, checked items, grid cells.
        static string State(Control p, string[] names) => string.Join("\n", names.Select(n =>
        {
            object v = Get<object>(p, n);
            switch (v)
            {
                case CheckedListBox l: return n + "=" + string.Join(",", l.CheckedItems.Cast<object>());
                case ComboBox c: return n + "=" + c.SelectedItem;
                case RadioButton r: return n + "=" + r.Checked;
                case CheckBox c: return n + "=" + c.Checked;
                case DataGridView g: return n + "=" + string.Join(" / ", g.Rows.Cast<DataGridViewRow>().Select(r => string.Join(";", r.Cells.Cast<DataGridViewCell>().Take(g.ColumnCount).Select(c => c.Value))));
                case Control c: return n + "=" + c.Text;
                default: return n + "=" + v?.GetType().GetProperty("Name")?.GetValue(v);
            }
        }));

        // One QUATALIA run: `before` works the dialog (set up a panel and save, or open a template), then the panel's
        // state is taken and OK pressed (a table goes to 0,0). Returns the state and the report: the Excel sheet's grid
        // lines or the new drawing table's rows.
        static (string State, List<string> Report) Run(HostDriver h, Action<Form> before, string[] names, params Action<Form>[] windows)
        {
            string state = null;
            Exception error = null;
            var console = Console.Out; var sw = new StringWriter();
            int tables = h.Session.Database.AllObjects.OfType<Table>().Count();
            Console.SetOut(sw);
            try
            {
                h.Run("QUATALIA", new[] { "0,0" }, new[] { new Action<Form>(f =>
                {
                    try
                    {
                        before(f);
                        state = State(Panel(f), names);
                        Get<Button>(f, "btn_ok").PerformClick();
                    }
                    catch (Exception e) { error = e; }
                    f.Close();
                }) }.Concat(windows).ToArray());
            }
            finally { Console.SetOut(console); }
            if (error != null) throw new Exception("windows: " + string.Join("\n", h.Windows), error);
            var t = h.Session.Database.AllObjects.OfType<Table>().Skip(tables).LastOrDefault();
            var report = t != null ? Enumerable.Range(0, t.Rows.Count).Select(r => string.Join(" | ", Enumerable.Range(0, t.Columns.Count).Select(c => t.Cells[r, c].TextString))).ToList()
                : sw.ToString().Split('\n').Where(l => l.StartsWith("|")).ToList();
            return (state, report);
        }

        static void Save(Form f) => Call(f, "button_save_Click", null, null);
        static void Open(Form f) => Call(f, "button_open_Click", null, null);

        // Adds a column per property ("property", "property@precision", "property@precision@row:value" for a combo row).
        static void Columns(Control p, string propertyCombo, params string[] columns)
        {
            var dgv = Get<DataGridView>(p, "dgv_table");
            foreach (var c in columns)
            {
                var parts = c.Split('@');
                Get<ComboBox>(p, propertyCombo).SelectedItem = parts[0];
                Call(p, "button_add_Click", null, null);
                if (parts.Length > 2) { var rc = parts[2].Split(':'); dgv.Rows[int.Parse(rc[0])].Cells[dgv.ColumnCount - 1].Value = rc[1]; }
                if (parts.Length > 1 && parts[1] != "") dgv.Rows[dgv.RowCount - 2].Cells[dgv.ColumnCount - 1].Value = parts[1];
            }
            dgv.Rows[0].Cells[0].Value = "Заголовок 1";
        }

        static readonly string[] AlignmentState = { "cb_sites", "cb_alignments", "align", "cb_reporttype", "tb_interval", "chb_aligngeometry",
            "rb_stationmanual", "tb_startstation", "tb_endstation", "rb_outexcel", "rb_outacad", "dgv_table" };

        // Alignment "Main" (second of its site), by points every 25 m with the alignment's geometry, 0+50 to 2+50, to Excel;
        // a profile elevation column on "Main FG" (not the first profile), precisions changed.
        static void AlignmentSetup(Form f)
        {
            var p = Panel(f);
            Get<ComboBox>(p, "cb_sites").SelectedItem = "Site T";
            Get<ComboBox>(p, "cb_alignments").SelectedItem = "Main";
            Get<ComboBox>(p, "cb_reporttype").SelectedIndex = 1;
            Columns(p, "cb_properties", "Тип точки", "Пикет", "Восточное положение@0.000", "Отметка профиля@0.0@3:Main FG");
            Get<TextBox>(p, "tb_interval").Text = "25.0";
            Get<CheckBox>(p, "chb_aligngeometry").Checked = true;
            Get<RadioButton>(p, "rb_stationmanual").Checked = true;
            Get<TextBox>(p, "tb_startstation").Text = "0+50.00";
            Get<TextBox>(p, "tb_endstation").Text = "2+50.00";
            Get<RadioButton>(p, "rb_outexcel").Checked = true;
            Get<TextBox>(f, "tb_reportname").Text = "Трасса Main";
        }

        [Fact]
        public void AnAlignmentTemplateSavedAndOpenedGivesTheSamePanelAndReport()
        {
            var file = Path.Combine(dir, "alignment.xml");
            var h = new HostDriver(Drawing);
            var saved = Run(h, f => { AlignmentSetup(f); Save(f); }, AlignmentState, FileAnswer(file));
            Assert.Contains("<XMLAlignmentClass", File.ReadAllText(file));
            var opened = Run(h, Open, AlignmentState, FileAnswer(file));
            Assert.Equal(saved.State, opened.State);
            Assert.True(saved.Report.Count > 5, string.Join("\n", saved.Report));
            Assert.Equal(saved.Report, opened.Report);
            Assert.Contains("Трасса Main", opened.Report[0]);
        }

        static readonly string[] ProfileState = { "cb_site", "cb_alignment", "cb_profile", "selectedalignment", "selectedprofile", "cb_reporttype",
            "tb_interval", "chb_alignmentgeometry", "chb_profilegeometry", "rb_stationmanual", "tb_startstation", "tb_endstation", "rb_outexcel", "rb_outacad", "dgv_table" };

        // Profile "Main FG" (second profile of the second alignment), by PVIs every 30 m with both geometries, 0+20 to 3+00,
        // to a drawing table; a difference column against "Main TOP" (not the first profile).
        [Fact]
        public void AProfileTemplateSavedAndOpenedGivesTheSamePanelAndReport()
        {
            var file = Path.Combine(dir, "profile.xml");
            var h = new HostDriver(Drawing);
            var saved = Run(h, f =>
            {
                Call(f, "linklabel_profile_LinkClicked", null, null);
                var p = Panel(f);
                Get<ComboBox>(p, "cb_site").SelectedItem = "Site T";
                Get<ComboBox>(p, "cb_alignment").SelectedItem = "Main";
                Get<ComboBox>(p, "cb_profile").SelectedItem = "Main FG";
                Get<ComboBox>(p, "cb_reporttype").SelectedIndex = 1;
                Columns(p, "cb_properties", "Тип точки", "Пикет", "Отметка@0.000", "Разница отметок профилей@0.00@2:Main TOP");
                Get<TextBox>(p, "tb_interval").Text = "30.0";
                Get<CheckBox>(p, "chb_alignmentgeometry").Checked = true;
                Get<CheckBox>(p, "chb_profilegeometry").Checked = true;
                Get<RadioButton>(p, "rb_stationmanual").Checked = true;
                Get<TextBox>(p, "tb_startstation").Text = "0+20.00";
                Get<TextBox>(p, "tb_endstation").Text = "3+00.00";
                Get<RadioButton>(p, "rb_outacad").Checked = true;
                Get<TextBox>(f, "tb_reportname").Text = "Профиль Main FG";
                Save(f);
            }, ProfileState, FileAnswer(file));
            Assert.Contains("<XMLProfileClass", File.ReadAllText(file));
            var opened = Run(h, Open, ProfileState, FileAnswer(file));
            Assert.Equal(saved.State, opened.State);
            Assert.True(saved.Report.Count > 5, string.Join("\n", saved.Report));
            Assert.Equal(saved.Report, opened.Report);
            Assert.Equal(2, h.Session.Database.AllObjects.OfType<Table>().Count());
        }

        static readonly string[] CorridorState = { "cb_corridors", "cb_baselines", "selectedbaseline", "chlb_regions", "rb_stationmanual",
            "cb_startstation", "cb_endstation", "rb_outexcel", "dgv_table" };

        // Corridor "C2" (not the first corridor) on its Baseline (2) (on Main), stations 2 to 5 of the list, to Excel.
        [Fact]
        public void ACorridorTemplateSavedAndOpenedKeepsItsBaselineAndGivesTheSameReport()
        {
            var file = Path.Combine(dir, "corridor.xml");
            var h = new HostDriver(Drawing);
            var saved = Run(h, f =>
            {
                Call(f, "linklabel_corridor_LinkClicked", null, null);
                var p = Panel(f);
                Get<ComboBox>(p, "cb_corridors").SelectedItem = "C2";
                Get<ComboBox>(p, "cb_baselines").SelectedItem = "Baseline (2)";
                Get<ComboBox>(p, "cb_assembly").SelectedItem = "Lane";
                Get<ComboBox>(p, "cb_subassembly").SelectedItem = "LaneRight";
                Get<ComboBox>(p, "cb_property").SelectedItem = "Пикет";
                Call(p, "button_add_Click", null, null);
                Get<ComboBox>(p, "cb_property").SelectedItem = "Отметка точки";
                Get<ComboBox>(p, "cb_code").SelectedItem = "ETW";
                Call(p, "button_add_Click", null, null);
                Get<RadioButton>(p, "rb_stationmanual").Checked = true;
                Get<ComboBox>(p, "cb_startstation").SelectedIndex = 1;
                Get<ComboBox>(p, "cb_endstation").SelectedIndex = 4;
                Get<RadioButton>(p, "rb_outexcel").Checked = true;
                Get<TextBox>(f, "tb_reportname").Text = "Коридор C2";
                Save(f);
            }, CorridorState, FileAnswer(file));
            Assert.Contains("<BaselineName>Baseline (2)</BaselineName>", File.ReadAllText(file));
            var opened = Run(h, Open, CorridorState, FileAnswer(file));
            Assert.Equal(saved.State, opened.State);
            Assert.Equal(4 + 2, saved.Report.Count);
            Assert.Equal(saved.Report, opened.Report);
        }

        // Under Mono a MessageBox is a form that keeps its text in msgbox_text; it is noted in `texts` and closed.
        static Action<Form> Message(List<string> texts) => m => { texts.Add(Get<string>(m, "msgbox_text")); m.Close(); };

        // The template names "Main" of "Site T"; on a drawing where that alignment is "Main 2" under another handle the user
        // is told, offered the siteless alignments (the list SelectorDialog is given), and the chosen "Free" is reported.
        [Fact]
        public void WhenTheTemplatesAlignmentIsNotFoundTheUserChoosesOneAndItIsUsed()
        {
            var file = Path.Combine(dir, "main.xml");
            string[] state = { "cb_sites", "cb_alignments", "align", "dgv_table" };
            var saved = Run(new HostDriver(Drawing), f =>
            {
                var p = Panel(f);
                Get<ComboBox>(p, "cb_sites").SelectedItem = "Site T";
                Get<ComboBox>(p, "cb_alignments").SelectedItem = "Main";
                Columns(p, "cb_properties", "Начальный пикет", "Конечный пикет", "Длина");
                Get<TextBox>(f, "tb_reportname").Text = "Main";
                Save(f);
            }, state, FileAnswer(file));
            var other = Path.Combine(dir, "other.txt");
            File.WriteAllText(other, File.ReadAllText(Path.Combine(Root, Drawing)).Replace("\"Main\" site", "\"Main 2\" handle=40 site")
                .Replace("=\"Main\"", "=\"Main 2\"").Replace("BASELINE \"Main\"", "BASELINE \"Main 2\"") + "ALIGNMENT \"Spare\"\n  LINE 0,400 50,400\nEND\n");
            var h = new HostDriver(other);
            var offered = new List<string>();
            var messages = new List<string>();
            var opened = Run(h, Open, state, FileAnswer(file), Message(messages), Choose("Free", offered));
            Assert.Equal(new[] { "Трасса, указанная в шаблоне XML не найдена в текущем чертеже!\n\nВыберите трассу из списка." }, messages);
            Assert.Equal(new[] { "Free", "Spare" }, offered);
            Assert.Equal("cb_sites=<Нет>\ncb_alignments=Free\nalign=Free\n" + saved.State.Split('\n').Last(), opened.State);
            Assert.Equal(saved.Report.Take(2), opened.Report.Take(2));
            Assert.Equal(new[] { "0+00.00", "1+50.00", "150.00" }, opened.Report.Skip(2).Single().Split('|').Skip(1).Take(3).Select(c => c.Trim()));
        }

        // A file that is none of the three templates gives the message, and the panel stays as it was.
        [Fact]
        public void AFileThatIsNoTemplateGivesTheMessage()
        {
            var file = Path.Combine(dir, "settings.xml");
            File.WriteAllText(file, "<?xml version=\"1.0\"?>\n<Settings><Size>20</Size></Settings>\n");
            var h = new HostDriver(Drawing);
            var messages = new List<string>();
            string before = null, after = null;
            h.Run("QUATALIA", new string[0], f =>
            {
                before = State(Panel(f), AlignmentState);
                Open(f);
                after = State(Panel(f), AlignmentState);
                f.Close();
            }, FileAnswer(file), Message(messages));
            Assert.Single(messages);
            Assert.StartsWith("Не удалось загрузить данные из выбранного файла шаблона таблицы!\nФайл не является шаблоном таблицы", messages[0]);
            Assert.Equal(before, after);
        }
    }
}
