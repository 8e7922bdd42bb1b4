// Stand-in for AutoCAD's Autodesk.AutoCAD.Windows dialogs (the colour dialog, shown as the WinForms colour dialog)
// and Autodesk.AutoCAD.Windows.Data (the list of hatch patterns).
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.Windows
{
    public class ColorDialog
    {
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByAci, 7);

        public System.Windows.Forms.DialogResult ShowDialog()
        {
            using (var dlg = new System.Windows.Forms.ColorDialog { FullOpen = true })
            {
                if (Color.ColorMethod == ColorMethod.ByColor) dlg.Color = System.Drawing.Color.FromArgb(Color.Red, Color.Green, Color.Blue);
                var r = dlg.ShowDialog();
                if (r == System.Windows.Forms.DialogResult.OK) Color = Color.FromRgb(dlg.Color.R, dlg.Color.G, dlg.Color.B);
                return r;
            }
        }
    }
}

namespace Autodesk.AutoCAD.Windows.Data
{
    // The hatch patterns the program offers: the stand-in has no acad.pat, so it lists the common predefined names.
    public sealed class HatchPatterns
    {
        private HatchPatterns() { }
        public static HatchPatterns Instance { get; } = new HatchPatterns();
        public System.Collections.Generic.IList<string> AllPatterns { get; } = new System.Collections.ObjectModel.ReadOnlyCollection<string>(new[]
        {
            "SOLID", "ANGLE", "ANSI31", "ANSI32", "ANSI33", "ANSI34", "ANSI35", "ANSI36", "ANSI37", "ANSI38", "AR-CONC", "BRICK",
            "CROSS", "DASH", "DOTS", "EARTH", "GRASS", "GRAVEL", "HONEY", "LINE", "NET", "SQUARE", "STARS", "SWAMP", "ZIGZAG"
        });
    }
}
