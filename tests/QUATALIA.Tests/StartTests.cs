/*
 * Checks what the QUATALIA command shows when it starts on examples/reports.txt: the builder's
 * title, the site, alignment, profile and corridor lists of its panels, and the warning for an
 * empty report name. Each test answers the dialog with one step that reads controls by their field
 * names and then closes the form.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;
using static QUATALIA.Tests.HostDriver;

namespace QUATALIA.Tests
{
    /// <summary>
    /// Runs alone because the tests share the process's open forms.
    /// </summary>
    [Collection("Windows")]
    public class StartTests
    {

        [Fact]
        public void StartCommandOpensTheReportBuilderWithTheDrawingsSitesAndAlignments()
        {
            var h = new HostDriver("examples/reports.txt");
            string title = null; string[] sites = null, siteless = null, aligns = null;
            Form dialog = null;
            h.Run("QUATALIA", new string[0], f =>
            {
                title = f.Text; dialog = f;
                var p = Panel(f);
                var cb = Get<ComboBox>(p, "cb_sites");
                sites = Items(cb);
                // Before a site is chosen, the list holds only the siteless alignment, Road B.
                // Choosing Site 1 refills it with Road A.
                siteless = Items(Get<ComboBox>(p, "cb_alignments"));
                cb.SelectedItem = "Site 1";
                aligns = Items(Get<ComboBox>(p, "cb_alignments"));
                f.Close();
            });
            Assert.Equal("Конструктор Отчетов", title);
            Assert.Contains("Site 1", sites);
            Assert.Equal(new[] { "Road B" }, siteless);
            Assert.Equal(new[] { "Road A" }, aligns);
            Assert.True(dialog.IsDisposed);   // the command disposes its dialog: none is left to a finalizer at exit
        }

        [Fact]
        public void SwitchingThePanelListsProfilesAndCorridors()
        {
            var h = new HostDriver("examples/reports.txt");
            string[] profiles = null, corridors = null;
            h.Run("QUATALIA", new string[0], f =>
            {
                Call(f, "linklabel_profile_LinkClicked", null, null);
                // Panel is read again after each switch, because the panel shown is the layout's
                // last control.
                profiles = Items(Get<ComboBox>(Panel(f), "cb_profile"));
                Call(f, "linklabel_corridor_LinkClicked", null, null);
                corridors = Items(Get<ComboBox>(Panel(f), "cb_corridors"));
                f.Close();
            });
            Assert.Equal(new[] { "Road B FG" }, profiles);
            Assert.Equal(new[] { "Corridor A" }, corridors);
        }

        [Fact]
        public void OkWithAnEmptyReportNameWarnsAndProducesNothing()
        {
            var h = new HostDriver("examples/reports.txt");
            var before = h.Session.ListText();
            h.Run("QUATALIA", new string[0], f =>
            {
                // The name box is left empty, so OK only warns, and HostDriver records and cancels
                // that warning.
                Get<Button>(f, "btn_ok").PerformClick();
                f.Close();
            });
            Assert.Contains(h.Windows, w => w.Contains("Название отчета не может быть пустым!"));
            Assert.Equal(before, h.Session.ListText());
        }
    }
}
