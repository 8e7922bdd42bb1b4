// Stand-in for AutoCAD's colour type (Autodesk.AutoCAD.Colors).
namespace Autodesk.AutoCAD.Colors
{
    public enum ColorMethod { ByBlock = 192, ByLayer = 193, ByColor = 194, ByAci = 195 }

    public sealed class Color
    {
        private Color(ColorMethod method, short index) { ColorMethod = method; ColorIndex = index; }
        public ColorMethod ColorMethod { get; }
        public short ColorIndex { get; }
        public byte Red { get; private set; }
        public byte Green { get; private set; }
        public byte Blue { get; private set; }
        public bool IsByLayer => ColorMethod == ColorMethod.ByLayer;
        public static Color FromColorIndex(ColorMethod method, short index) =>
            new Color(method, method == ColorMethod.ByLayer ? (short)256 : method == ColorMethod.ByBlock ? (short)0 : index);
        public static Color FromRgb(byte red, byte green, byte blue) =>
            new Color(ColorMethod.ByColor, -1) { Red = red, Green = green, Blue = blue };
        public System.Drawing.Color ColorValue => ColorMethod == ColorMethod.ByColor
            ? System.Drawing.Color.FromArgb(Red, Green, Blue) : Aci(ColorIndex);
        /// <summary>
        /// Approximate in this stub: indices 0 to 9 get a named colour and every other index gives
        /// White, whereas AutoCAD gives each colour index its own RGB value.
        /// </summary>
        private static System.Drawing.Color Aci(short i)
        {
            var basic = new[] { "Black", "Red", "Yellow", "Lime", "Cyan", "Blue", "Magenta", "White", "Gray", "LightGray" };
            return System.Drawing.Color.FromName(i >= 0 && i < basic.Length ? basic[i] : "White");
        }
        public override string ToString() =>
            ColorMethod == ColorMethod.ByColor ? Red + "," + Green + "," + Blue
            : ColorIndex == 256 ? "BYLAYER" : ColorIndex == 0 ? "BYBLOCK" : ColorIndex.ToString();
        public override bool Equals(object o) => o is Color c && c.ColorMethod == ColorMethod && c.ColorIndex == ColorIndex && c.Red == Red && c.Green == Green && c.Blue == Blue;
        public override int GetHashCode() => ColorIndex ^ (Red << 8) ^ (Green << 16) ^ (Blue << 24);
    }
}
