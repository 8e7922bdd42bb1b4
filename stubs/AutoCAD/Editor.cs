// Stand-in for AutoCAD's Autodesk.AutoCAD.EditorInput.Editor: the command line of a document. Prompts echo their
// message to HostServices.Output and read ONE answer line from HostServices.Input: an entity by its handle in hex
// (as Handle.ToString() shows it), optionally followed by the picked point x,y[,z], a point as x,y[,z] (or @dx,dy[,dz] from the base point), an angle in degrees,
// numbers in invariant culture, keywords. An empty line answers None; "*Cancel*" or end of input cancels.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed partial class Editor
    {
        internal Editor(Document doc) { Document = doc; }
        internal static System.IO.TextWriter Out => HostServices.Output ?? Console.Out;
        public Document Document { get; }
        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;

        public void WriteMessage(string message, params object[] parameter) =>
            Out.Write(parameter == null || parameter.Length == 0 ? message : string.Format(message, parameter));

        // Echoes the prompt, reads one line; null = cancelled.
        internal string Ask(string message)
        {
            var o = Out;
            o.Write(message);
            var line = HostServices.Input?.ReadLine();
            // A typed answer is already on the console; one read from a file or a test is echoed.
            if (HostServices.Input != Console.In || Console.IsInputRedirected || line == null) o.WriteLine(line == null ? "" : line.Trim());
            if (line == null || line.Trim().Equals("*Cancel*", StringComparison.OrdinalIgnoreCase)) return null;
            return line.Trim();
        }

        // Reads until the answer is cancel, empty, a keyword, or accepted by parse (which writes its own complaint).
        internal PromptStatus Read(PromptOptions opt, Func<string, bool> parse, out string text)
        {
            while (true)
            {
                text = Ask(opt.FullMessage);
                if (text == null) return PromptStatus.Cancel;
                if (text.Length == 0) return PromptStatus.None;
                var kw = opt.Keywords.Match(text);
                if (kw != null) { text = kw; return PromptStatus.Keyword; }
                if (parse(text)) return PromptStatus.OK;
            }
        }

        private static bool TryNumber(string s, out double v) =>
            double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out v);

        internal bool TryPoint(string s, PromptPointOptions opt, out Point3d p)
        {
            p = Point3d.Origin;
            bool rel = s.StartsWith("@");
            var parts = (rel ? s.Substring(1) : s).Split(',');
            var v = new double[3];
            bool ok = parts.Length >= 2 && parts.Length <= 3;
            for (int i = 0; ok && i < parts.Length; i++) ok = TryNumber(parts[i].Trim(), out v[i]);
            if (!ok) { Out.WriteLine("Invalid point (x,y[,z])."); return false; }
            p = new Point3d(v[0], v[1], v[2]);
            if (rel && opt != null && opt.UseBasePoint) p = new Point3d(opt.BasePoint.X + v[0], opt.BasePoint.Y + v[1], opt.BasePoint.Z + v[2]);
            return true;
        }

        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            Point3d p = Point3d.Origin;
            var st = Read(options, s => TryPoint(s, options, out p), out var text);
            return new PromptPointResult(st, st == PromptStatus.OK ? null : text, p);
        }

        private PromptDoubleResult ReadDouble(PromptNumericalOptions options, double factor, double def, bool isDefault)
        {
            double v = 0;
            var st = Read(options, s =>
            {
                if (!TryNumber(s, out v)) { Out.WriteLine("Requires numeric value."); return false; }
                if (!options.AllowNegative && v < 0) { Out.WriteLine("Value must be positive."); return false; }
                if (!options.AllowZero && v == 0) { Out.WriteLine("Value must be nonzero."); return false; }
                v *= factor;
                return true;
            }, out var text);
            if (st == PromptStatus.None && isDefault) { st = PromptStatus.OK; v = def; }
            return new PromptDoubleResult(st, st == PromptStatus.OK ? null : text, v);
        }

        public PromptDoubleResult GetAngle(PromptAngleOptions options) =>
            ReadDouble(options, Math.PI / 180.0, options.DefaultValue, options.UseDefaultValue);

        // An entity of the drawing a user can pick: a live entity owned by model or paper space.
        private Entity Pickable(string text) =>
            long.TryParse(text, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out var h) && Document.Database.GetObjectByHandle(h) is Entity e && InLayout(e) ? e : null;
        private bool InLayout(Entity e) =>
            !e.IsErased && Document.Database.GetObjectByHandle(e.OwnerId.Handle.Value) is BlockTableRecord btr && btr.IsLayout;

        // Without a given pick point: the middle of a curve, else the centre of the entity's extents.
        private static Point3d PointOn(Entity e)
        {
            try
            {
                if (e is Curve c) return c.GetPointAtParameter((c.StartParam + c.EndParam) / 2);
                var x = e.GeometricExtents;
                return new Point3d((x.MinPoint.X + x.MaxPoint.X) / 2, (x.MinPoint.Y + x.MaxPoint.Y) / 2, (x.MinPoint.Z + x.MaxPoint.Z) / 2);
            }
            catch (System.Exception) { return Point3d.Origin; }
        }

        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            Entity picked = null;
            var at = Point3d.Origin;
            var st = Read(options, s =>
            {
                var words = s.Split(new[] { ' ' }, 2, StringSplitOptions.RemoveEmptyEntries);
                picked = Pickable(words[0]);
                if (picked != null && words.Length > 1 && !TryPoint(words[1].Trim(), null, out at)) return false;
                if (picked != null && words.Length == 1) at = PointOn(picked);
                if (picked == null) { Out.WriteLine("*Invalid selection* (give an entity handle in hex)"); return false; }
                if (options.IsAllowed(picked.GetType())) return true;
                Out.WriteLine(options.RejectMessage ?? "*Invalid selection*");
                return false;
            }, out var text);
            return st == PromptStatus.OK ? new PromptEntityResult(st, null, picked.ObjectId, at) : new PromptEntityResult(st, text, ObjectId.Null, Point3d.Origin);
        }

        public PromptSelectionResult SelectAll(SelectionFilter filter)
        {
            var ids = Document.Database.AllObjects.OfType<Entity>().Where(InLayout)
                .Where(e => filter == null || filter.Matches(e)).Select(e => e.ObjectId).ToArray();
            return ids.Length == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }

        // A jig is sampled once per answer line; Update runs when a value was acquired. An empty answer stays None
        // when the sampler cancels on it.
        public PromptResult Drag(Jig jig)
        {
            var prompts = new JigPrompts(this);
            var s = jig.DoSample(prompts);
            if (s == SamplerStatus.Cancel) return new PromptResult(prompts.Status == PromptStatus.None ? PromptStatus.None : PromptStatus.Cancel, null);
            if (prompts.Status == PromptStatus.OK && s != SamplerStatus.NoChange) jig.DoUpdate();
            return new PromptResult(prompts.Status, prompts.Text);
        }
    }

    public sealed class SelectionFilter
    {
        private readonly TypedValue[] values;
        public SelectionFilter(TypedValue[] value) { values = value ?? new TypedValue[0]; }

        // Every group must match (AND). Supported: 0 entity type (DXF name), 8 layer; wildcard patterns allowed.
        internal bool Matches(Entity e)
        {
            foreach (var tv in values)
            {
                var pattern = Convert.ToString(tv.Value, CultureInfo.InvariantCulture);
                switch (tv.TypeCode)
                {
                    case 0: if (!WcMatch(DxfNames.Of(e.GetType()), pattern)) return false; break;
                    case 8: if (!WcMatch(e.Layer, pattern)) return false; break;
                    default: throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidDxfCode, "Filter DXF code " + tv.TypeCode + " is not supported by the stand-in");
                }
            }
            return true;
        }

        // AutoCAD-style wildcards: comma-separated alternatives, * and ?, leading ~ negates.
        internal static bool WcMatch(string s, string pattern)
        {
            bool neg = pattern.StartsWith("~");
            if (neg) pattern = pattern.Substring(1);
            // Only *, ?, commas and a leading ~ are handled here. The library's other wildcard
            // characters (#, @, ., [ ] and the backquote escape) are escaped or left as they are,
            // so each matches only itself.
            var rx = "^(" + string.Join("|", pattern.Split(',').Select(p => Regex.Escape(p.Trim()).Replace("\\*", ".*").Replace("\\?", "."))) + ")$";
            return Regex.IsMatch(s ?? "", rx, RegexOptions.IgnoreCase) != neg;
        }
    }

    internal static class DxfNames
    {
        private static readonly Dictionary<string, string> map = new Dictionary<string, string>
        {
            ["Polyline"] = "LWPOLYLINE", ["Polyline2d"] = "POLYLINE", ["Polyline3d"] = "POLYLINE", ["Line"] = "LINE",
            ["Circle"] = "CIRCLE", ["Arc"] = "ARC", ["DBText"] = "TEXT", ["MText"] = "MTEXT", ["BlockReference"] = "INSERT",
            ["Hatch"] = "HATCH", ["DBPoint"] = "POINT", ["Table"] = "ACAD_TABLE", ["Region"] = "REGION", ["Ray"] = "RAY",
            ["Xline"] = "XLINE", ["AttributeReference"] = "ATTRIB", ["Spline"] = "SPLINE", ["Ellipse"] = "ELLIPSE",
            ["Alignment"] = "AECC_ALIGNMENT", ["FeatureLine"] = "AECC_FEATURE_LINE", ["TinSurface"] = "AECC_TIN_SURFACE",
            ["TinVolumeSurface"] = "AECC_TINVOLUME_SURFACE", ["Profile"] = "AECC_PROFILE", ["Corridor"] = "AECC_CORRIDOR",
            ["Parcel"] = "AECC_PARCEL", ["ProfileView"] = "AECC_PROFILE_VIEW", ["CogoPoint"] = "AECC_COGO_POINT",
        };
        internal static string Of(Type t)
        {
            for (var b = t; b != null && b != typeof(Entity); b = b.BaseType)
                if (map.TryGetValue(b.Name, out var n)) return n;
            return (t.Namespace != null && t.Namespace.StartsWith("Autodesk.Civil") ? "AECC_" : "") + t.Name.ToUpperInvariant();
        }
    }

    public class SelectionSet
    {
        private readonly ObjectId[] ids;
        internal SelectionSet(ObjectId[] ids) { this.ids = ids; }
        public ObjectId[] GetObjectIds() => (ObjectId[])ids.Clone();
    }
}
