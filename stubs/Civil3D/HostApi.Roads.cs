// Stand-in only (no Civil 3D counterpart): factory methods the host calls to load alignments, profiles, assemblies and
// corridors from a drawing file, and the body lines it writes back on SAVE.
//   ObjectId CreateAlignment(Database db, string name, ObjectId siteId /*Null = siteless*/, string layer, double startStation)
//   void AddAlignmentLine(ObjectId alignment, Point2d start, Point2d end)
//   void AddAlignmentArc(ObjectId alignment, Point2d start, Point2d end, Point2d center, bool clockwise)
//   void AddAlignmentSpiral(ObjectId alignment, Point2d start, double startDirection /*radians ccw from +X*/, double length,
//                           double radiusIn, double radiusOut /*0 = infinite*/, bool clockwise)
//   ObjectId CreateProfile(ObjectId alignment, string name, string layer)
//   void AddProfilePvi(ObjectId profile, double station, double elevation, double curveLength = 0,
//                      ProfileEntityType curveType = ParabolaSymmetric, double curveLength2 = 0 /*asymmetric: L1 = curveLength*/)
//   ObjectId CreateAssembly(Database db, string name, string layer = "0")
//   ObjectId AddSubassembly(ObjectId assembly, string name, SubassemblySideType side = None, int attachSub = -1, int attachPoint = -1)
//   int AddSubassemblyPoint(ObjectId sub, double offset, double elevation, params string[] codes)
//   int AddSubassemblyLink(ObjectId sub, int fromPoint, int toPoint, params string[] codes)
//   int AddSubassemblyShape(ObjectId sub, int[] links, params string[] codes)
//   ObjectId CreateCorridor(Database db, string name, string layer = "0")
//   int AddBaseline(ObjectId corridor, ObjectId alignment, ObjectId profile)
//   void AddRegion(ObjectId corridor, int baseline, string name, ObjectId assembly, double startStation, double endStation, double frequency)
//   IList<string> GetRoadsBody(DBObject obj)  // SAVE body lines of an Alignment, Profile, Assembly or Corridor:
//        LINE x,y x,y | ARC x,y x,y cx,cy cw|ccw | SPIRAL x,y dirDeg length radiusIn radiusOut cw|ccw
//        PVI station elevation [curveLength] [type=circular|asymmetric length2=L2]
//        SUB name [side=left|right] [attach=sub.point] | POINT offset elevation [codes=A,B] | LINK i j [codes=..] | SHAPE i,j,.. [codes=..]
//        BASELINE alignment profile | REGION name assembly start end [frequency=f]
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil.ApplicationServices
{
    public static partial class CivilHostApi
    {
        private static T Obj<T>(ObjectId id) where T : DBObject =>
            CivilDb.Peek<T>(id) ?? throw new ArgumentException("Object " + id + " is not a " + typeof(T).Name + ".");

        public static ObjectId CreateAlignment(Database db, string name, ObjectId siteId, string layer, double startStation)
        {
            var a = new Alignment { Name = name, SiteId = siteId, StartingStation = startStation, Layer = layer ?? "0" };
            return CivilDb.AddToModelSpace(db, a);
        }

        public static void AddAlignmentLine(ObjectId alignment, Point2d start, Point2d end) =>
            Obj<Alignment>(alignment).Append(new AlignmentEntity(new AlignmentSubEntityLine(start, end)));

        public static void AddAlignmentArc(ObjectId alignment, Point2d start, Point2d end, Point2d center, bool clockwise) =>
            Obj<Alignment>(alignment).Append(new AlignmentEntity(new AlignmentSubEntityArc(start, end, center, clockwise)));

        public static void AddAlignmentSpiral(ObjectId alignment, Point2d start, double startDirection, double length, double radiusIn, double radiusOut, bool clockwise) =>
            Obj<Alignment>(alignment).Append(new AlignmentEntity(new AlignmentSubEntitySpiral(start, startDirection, length, radiusIn, radiusOut, clockwise)));

        public static ObjectId CreateProfile(ObjectId alignment, string name, string layer)
        {
            var al = Obj<Alignment>(alignment);
            var p = new Profile { Name = name, AlignmentId = alignment, Layer = layer ?? "0" };
            return CivilDb.AddToModelSpace(al.Database, p);
        }

        public static void AddProfilePvi(ObjectId profile, double station, double elevation, double curveLength = 0,
            ProfileEntityType curveType = ProfileEntityType.ParabolaSymmetric, double curveLength2 = 0) =>
            Obj<Profile>(profile).AddPVI(new ProfilePVI(station, elevation) { CurveLength = curveLength, CurveType = curveType, CurveLength2 = curveLength2 });

        public static ObjectId CreateAssembly(Database db, string name, string layer = "0") =>
            CivilDb.AddToModelSpace(db, new Assembly { Name = name, Layer = layer ?? "0" });

        public static ObjectId AddSubassembly(ObjectId assembly, string name, SubassemblySideType side = SubassemblySideType.None, int attachSub = -1, int attachPoint = -1)
        {
            var asm = Obj<Assembly>(assembly);
            var s = new Subassembly { Name = name, Side = side, Layer = asm.Layer };
            if (attachSub >= 0)
            {
                s.AttachSub = Obj<Subassembly>(asm.subs[attachSub]);
                if (attachPoint < 0 || attachPoint >= s.AttachSub.points.Count) throw new ArgumentOutOfRangeException(nameof(attachPoint));
                s.AttachPoint = attachPoint;
            }
            var id = asm.Database.AddDBObject(s);
            asm.subs.Add(id);
            return id;
        }

        public static int AddSubassemblyPoint(ObjectId sub, double offset, double elevation, params string[] codes)
        {
            var s = Obj<Subassembly>(sub);
            s.points.Add(new Subassembly.PointDef { Offset = offset, Elevation = elevation, Codes = codes ?? new string[0] });
            return s.points.Count - 1;
        }

        public static int AddSubassemblyLink(ObjectId sub, int fromPoint, int toPoint, params string[] codes)
        {
            var s = Obj<Subassembly>(sub);
            if (fromPoint < 0 || toPoint < 0 || fromPoint >= s.points.Count || toPoint >= s.points.Count) throw new ArgumentOutOfRangeException(nameof(toPoint));
            s.links.Add(new Subassembly.LinkDef { From = fromPoint, To = toPoint, Codes = codes ?? new string[0] });
            return s.links.Count - 1;
        }

        public static int AddSubassemblyShape(ObjectId sub, int[] links, params string[] codes)
        {
            var s = Obj<Subassembly>(sub);
            if (links.Any(i => i < 0 || i >= s.links.Count)) throw new ArgumentOutOfRangeException(nameof(links));
            s.shapes.Add(new Subassembly.ShapeDef { Links = links.ToArray(), Codes = codes ?? new string[0] });
            return s.shapes.Count - 1;
        }

        public static ObjectId CreateCorridor(Database db, string name, string layer = "0") =>
            CivilDb.AddToModelSpace(db, new Corridor { Name = name, Layer = layer ?? "0" });

        public static int AddBaseline(ObjectId corridor, ObjectId alignment, ObjectId profile)
        {
            var c = Obj<Corridor>(corridor);
            Obj<Alignment>(alignment); Obj<Profile>(profile);
            c.baselines.Add(new Baseline("Baseline (" + (c.baselines.Count + 1) + ")", alignment, profile));
            return c.baselines.Count - 1;
        }

        public static void AddRegion(ObjectId corridor, int baseline, string name, ObjectId assembly, double startStation, double endStation, double frequency)
        {
            var b = Obj<Corridor>(corridor).baselines[baseline];
            Obj<Assembly>(assembly);
            if (endStation < startStation) throw new ArgumentException("Region end is before its start.");
            b.regions.Add(new BaselineRegion(b, name, assembly, startStation, endStation, frequency));
        }

        public static IList<string> GetRoadsBody(DBObject obj)
        {
            var l = new List<string>();
            string N(double v) => v.ToString("0.########", CultureInfo.InvariantCulture);
            string P(Point2d p) => N(p.X) + "," + N(p.Y);
            string Q(string s) => s.Contains(' ') || s.Length == 0 ? "\"" + s.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"" : s;
            string C(IEnumerable<string> codes) => codes.Any(c => c != "") ? " codes=" + string.Join(",", codes.Where(c => c != "")) : "";
            string R(double r) => double.IsInfinity(r) ? "0" : N(r);
            switch (obj)
            {
                case Alignment a:
                    foreach (var s in a.Subs)
                        if (s is AlignmentSubEntityLine ln) l.Add("LINE " + P(ln.StartPoint) + " " + P(ln.EndPoint));
                        else if (s is AlignmentSubEntityArc ar) l.Add("ARC " + P(ar.StartPoint) + " " + P(ar.EndPoint) + " " + P(ar.CenterPoint) + (ar.Clockwise ? " cw" : " ccw"));
                        else if (s is AlignmentSubEntitySpiral sp) l.Add("SPIRAL " + P(sp.StartPoint) + " " + N(sp.StartDirection * 180 / Math.PI) + " " + N(sp.Length) + " " + R(sp.RadiusIn) + " " + R(sp.RadiusOut) + (sp.Clockwise ? " cw" : " ccw"));
                    break;
                case Profile p:
                    foreach (var v in p.pvis)
                        l.Add("PVI " + N(v.Station) + " " + N(v.Elevation) + (v.CurveLength > 0 ? " " + N(v.CurveLength) : "")
                            + (v.CurveLength > 0 && v.CurveType == ProfileEntityType.Circular ? " type=circular" : "")
                            + (v.CurveLength > 0 && v.CurveType == ProfileEntityType.ParabolaAsymmetric ? " type=asymmetric length2=" + N(v.CurveLength2) : ""));
                    break;
                case Assembly asm:
                    var subs = asm.Subassemblies.ToList();
                    foreach (var s in subs)
                    {
                        l.Add("SUB " + Q(s.Name) + (s.HasSide ? " side=" + s.Side.ToString().ToLowerInvariant() : "")
                            + (s.AttachSub != null ? " attach=" + subs.IndexOf(s.AttachSub) + "." + s.AttachPoint : ""));
                        foreach (var pt in s.points) l.Add("POINT " + N(pt.Offset) + " " + N(pt.Elevation) + C(pt.Codes));
                        foreach (var lk in s.links) l.Add("LINK " + lk.From + " " + lk.To + C(lk.Codes));
                        foreach (var sh in s.shapes) l.Add("SHAPE " + string.Join(",", sh.Links) + C(sh.Codes));
                    }
                    break;
                case Corridor c:
                    foreach (var b in c.baselines)
                    {
                        l.Add("BASELINE " + Q(CivilDb.Peek<Alignment>(b.AlignmentId)?.Name ?? "") + " " + Q(CivilDb.Peek<Profile>(b.ProfileId)?.Name ?? ""));
                        foreach (var r in b.regions)
                            l.Add("REGION " + Q(r.Name) + " " + Q(CivilDb.Peek<Assembly>(r.AssemblyId)?.Name ?? "") + " " + N(r.StartStation) + " " + N(r.EndStation) + " frequency=" + N(r.Frequency));
                    }
                    break;
            }
            return l;
        }
    }
}
