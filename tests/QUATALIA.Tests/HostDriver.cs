using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Xunit;

namespace QUATALIA.Tests
{
    // Test helper: a host session on a drawing file with QUATALIA loaded through the host's NETLOAD path; prompt answers
    // fed as lines, and the windows the command opens answered in order (a window with no step left is cancelled).
    public class HostDriver
    {
        public readonly Host.Session Session = new Host.Session();
        public readonly StringWriter Output = new StringWriter();
        public readonly List<string> Windows = new List<string>();

        public HostDriver(string drawingFile)
        {
            Host.Session.Setup(1033, new StringReader(""), Output);
            HostServices.CloseAll();
            Session.Open(Path.Combine(Root, drawingFile));
            Session.NetLoad(typeof(QUATALIA.MainClass).Assembly.Location);
        }

        // The repository's root folder (this file lies in tests/QUATALIA.Tests).
        public static string Root => Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Here()), "..", ".."));
        static string Here([System.Runtime.CompilerServices.CallerFilePath] string path = "") => path;

        public void Run(string command, IEnumerable<string> lines, params Action<Form>[] steps)
        {
            HostServices.Input = new StringReader(string.Join("\n", lines));
            var pending = new Queue<Action<Form>>(steps);
            var answered = new HashSet<Form>();
            using (var timer = new Timer { Interval = 100 })
            {
                timer.Tick += (s, e) =>
                {
                    var f = System.Windows.Forms.Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.Visible && !answered.Contains(x));
                    if (f == null) return;
                    answered.Add(f);
                    Windows.Add(f.GetType().Name + ": " + f.Text + " " + Text(f));
                    // the step runs after this tick returns, so a window it opens is answered by the next ticks
                    var step = pending.Count > 0 ? pending.Dequeue() : x => { x.DialogResult = DialogResult.Cancel; x.Close(); };
                    f.BeginInvoke(step, f);
                };
                timer.Start();
                Session.Execute(command);
            }
        }

        // Runs the report command, the dialog answered by step, and returns the report as its output holds it: the stand-in
        // Excel's printed grid (excel) or the newest drawing table's cells, a row a string[], title row first.
        public List<string[]> Report(bool excel, Action<Form> step)
        {
            var console = Console.Out; var sw = new StringWriter();
            Console.SetOut(sw);
            try { Run("QUATALIA", new[] { "0,0" }, step); }
            finally { Console.SetOut(console); }
            if (excel)
                return sw.ToString().Split('\n').Where(l => l.StartsWith("|"))
                    .Select(l => l.Trim().Trim('|').Split('|').Select(x => x.Trim()).ToArray()).ToList();
            var t = Session.Database.AllObjects.OfType<Autodesk.AutoCAD.DatabaseServices.Table>().LastOrDefault();
            return t == null ? new List<string[]>() : Enumerable.Range(0, t.Rows.Count)
                .Select(r => Enumerable.Range(0, t.Columns.Count).Select(c => t.Cells[r, c].TextString).ToArray()).ToList();
        }

        // The report panel: the last control of the dialog's layout.
        public static Control Panel(Form f) => Get<TableLayoutPanel>(f, "tlp_dialog").Controls.Cast<Control>().Last();

        static string Text(Control c) => string.Join(" | ", c.Controls.Cast<Control>().Select(x => x.Text + " " + Text(x)));

        // A designer field or a handler of a form or control, found by name.
        public static T Get<T>(object o, string field) =>
            (T)o.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);

        public static void Call(object o, string method, params object[] args) =>
            o.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(o, args);

        public static string[] Items(ComboBox cb) => cb.Items.Cast<object>().Select(i => i.ToString()).ToArray();
    }

    [CollectionDefinition("Windows", DisableParallelization = true)]
    public class WindowsCollection { }
}
