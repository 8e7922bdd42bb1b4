// Stand-in for AutoCAD's curve entities (Autodesk.AutoCAD.DatabaseServices: Curve, Polyline, Polyline3d, Line, Arc, Circle, Ray, Xline).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using static Autodesk.AutoCAD.Geometry.Fmt;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum Intersect { OnBothOperands = 0, ExtendThis = 1, ExtendArgument = 2, ExtendBoth = 3 }
    public enum Poly3dType { SimplePoly = 0 }

    // one straight (Bulge = 0) or circular segment from A to B; Bulge = tan(sweep / 4), positive = counter-clockwise
    internal struct Seg
    {
        public Point3d A, B;
        public double Bulge;
        public Seg(Point3d a, Point3d b, double bulge) { A = a; B = b; Bulge = bulge; }
        public bool IsArc => Math.Abs(Bulge) > 1e-12 && Chord > 0;
        double Chord => Math.Sqrt((B.X - A.X) * (B.X - A.X) + (B.Y - A.Y) * (B.Y - A.Y));
        public double Sweep => 4 * Math.Atan(Bulge);
        public double Radius => Chord / (2 * Math.Abs(Math.Sin(Sweep / 2)));
        public Point3d Center
        {
            get
            {
                double f = (1 - Bulge * Bulge) / (4 * Bulge);
                return new Point3d((A.X + B.X) / 2 - (B.Y - A.Y) * f, (A.Y + B.Y) / 2 + (B.X - A.X) * f, (A.Z + B.Z) / 2);
            }
        }
        public double StartAngle { get { var c = Center; return Math.Atan2(A.Y - c.Y, A.X - c.X); } }
        public double Length => IsArc ? Radius * Math.Abs(Sweep) : A.DistanceTo(B);
        public Point3d At(double f)
        {
            if (!IsArc) return A + (B - A) * f;
            var c = Center; double a = StartAngle + Sweep * f, r = Radius;
            return new Point3d(c.X + r * Math.Cos(a), c.Y + r * Math.Sin(a), A.Z + (B.Z - A.Z) * f);
        }
        // fraction of the segment nearest to p
        public double Nearest(Point3d p)
        {
            if (!IsArc)
            {
                var d = B - A; double l2 = d.DotProduct(d);
                return l2 == 0 ? 0 : Math.Max(0, Math.Min(1, (p - A).DotProduct(d) / l2));
            }
            double f = SweepFraction(Math.Atan2(p.Y - Center.Y, p.X - Center.X));
            if (f >= 0 && f <= 1) return f;
            return At(0).DistanceTo(p) <= At(1).DistanceTo(p) ? 0 : 1;
        }
        // fraction along the sweep of the given angle, or -1 when outside
        public double SweepFraction(double angle)
        {
            double d = (angle - StartAngle) * Math.Sign(Sweep), s = Math.Abs(Sweep);
            d = ((d % (2 * Math.PI)) + 2 * Math.PI) % (2 * Math.PI);
            if (d > s + 1e-9) { if (2 * Math.PI - d < 1e-9) return 0; return -1; }
            return Math.Min(d / s, 1);
        }
        public Seg Reversed => new Seg(B, A, -Bulge);
        public Seg Transformed(Matrix3d m)
        {
            var x = m.Apply(Vector3d.XAxis); var y = m.Apply(Vector3d.YAxis);
            return new Seg(m.Apply(A), m.Apply(B), x.X * y.Y - x.Y * y.X < 0 ? -Bulge : Bulge);
        }
        public IEnumerable<Point3d> ExtremePoints()
        {
            yield return A; yield return B;
            if (!IsArc) yield break;
            var c = Center; double r = Radius;
            for (int k = 0; k < 4; k++)
                if (SweepFraction(k * Math.PI / 2) >= 0) yield return new Point3d(c.X + r * Math.Cos(k * Math.PI / 2), c.Y + r * Math.Sin(k * Math.PI / 2), c.Z);
        }
        // points along the segment for polygon work (arcs split into short chords), without B
        public IEnumerable<Point3d> Tessellate()
        {
            int n = IsArc ? Math.Max(2, (int)Math.Ceiling(Math.Abs(Sweep) / (Math.PI / 180))) : 1;
            for (int i = 0; i < n; i++) yield return At((double)i / n);
        }
    }

    // a primitive for intersections: a line P + t*D (t in [T0,T1]) or a circle arc
    internal class Prim
    {
        public bool Circ;
        public Point3d P; public Vector3d D; public double T0, T1;
        public Seg S; public bool Full;
        public static Prim Of(Seg s, bool extendStart, bool extendEnd)
        {
            if (s.IsArc) return new Prim { Circ = true, S = s, Full = extendStart || extendEnd };
            return new Prim
            {
                P = s.A, D = s.B - s.A,
                T0 = extendStart ? double.NegativeInfinity : 0, T1 = extendEnd ? double.PositiveInfinity : 1
            };
        }
        bool OnArc(Point3d p) => Full || S.SweepFraction(Math.Atan2(p.Y - S.Center.Y, p.X - S.Center.X)) >= 0;
        bool InT(double t) => t >= T0 - 1e-9 && t <= T1 + 1e-9;
        public static IEnumerable<Point3d> Cross(Prim a, Prim b)
        {
            if (!a.Circ && !b.Circ)
            {
                double den = a.D.X * b.D.Y - a.D.Y * b.D.X;
                if (Math.Abs(den) < 1e-12 * (a.D.Length * b.D.Length + 1e-300)) yield break;
                var w = b.P - a.P;
                double t = (w.X * b.D.Y - w.Y * b.D.X) / den, u = (w.X * a.D.Y - w.Y * a.D.X) / den;
                if (a.InT(t) && b.InT(u)) yield return a.P + a.D * t;
                yield break;
            }
            if (a.Circ && !b.Circ)
            {
                foreach (var p in Cross(b, a)) yield return new Point3d(p.X, p.Y, a.S.Center.Z);
                yield break;
            }
            if (!a.Circ)
            {
                var c = b.S.Center; double r = b.S.Radius;
                double dx = a.D.X, dy = a.D.Y, fx = a.P.X - c.X, fy = a.P.Y - c.Y;
                double qa = dx * dx + dy * dy, qb = 2 * (fx * dx + fy * dy), qc = fx * fx + fy * fy - r * r;
                if (qa == 0) yield break;
                double disc = qb * qb - 4 * qa * qc;
                if (disc < -1e-9 * qb * qb) yield break;
                disc = Math.Sqrt(Math.Max(0, disc));
                var ts = disc < 1e-12 * Math.Abs(qb) ? new[] { -qb / (2 * qa) } : new[] { (-qb - disc) / (2 * qa), (-qb + disc) / (2 * qa) };
                foreach (var t in ts)
                {
                    var p = a.P + a.D * t;
                    if (a.InT(t) && b.OnArc(p)) yield return p;
                }
                yield break;
            }
            var c1 = a.S.Center; var c2 = b.S.Center; double r1 = a.S.Radius, r2 = b.S.Radius;
            double d = Math.Sqrt((c2.X - c1.X) * (c2.X - c1.X) + (c2.Y - c1.Y) * (c2.Y - c1.Y));
            if (d == 0 || d > r1 + r2 + 1e-9 || d < Math.Abs(r1 - r2) - 1e-9) yield break;
            double x = (d * d + r1 * r1 - r2 * r2) / (2 * d), h = Math.Sqrt(Math.Max(0, r1 * r1 - x * x));
            double ux = (c2.X - c1.X) / d, uy = (c2.Y - c1.Y) / d;
            foreach (var s in h < 1e-12 ? new[] { 0.0 } : new[] { -1.0, 1.0 })
            {
                var p = new Point3d(c1.X + ux * x - uy * h * s, c1.Y + uy * x + ux * h * s, c1.Z);
                if (a.OnArc(p) && b.OnArc(p)) yield return p;
            }
        }
    }

    public abstract partial class Entity
    {
        protected internal virtual Curve AsCurve() => this as Curve;
        public void IntersectWith(Entity entityPointer, Intersect intersectType, Point3dCollection points, IntPtr thisGraphicSystemMarker, IntPtr otherGraphicSystemMarker) =>
            IntersectWith(entityPointer, intersectType, null, points, thisGraphicSystemMarker, otherGraphicSystemMarker);
        /// <summary>
        /// The projection plane and the graphics markers are ignored, and crossings are found from
        /// X and Y alone. Entities that are not curves give no points here, while the library
        /// intersects those too.
        /// </summary>
        public void IntersectWith(Entity entityPointer, Intersect intersectType, Plane projectionPlane, Point3dCollection points, IntPtr thisGraphicSystemMarker, IntPtr otherGraphicSystemMarker)
        {
            var a = AsCurve(); var b = entityPointer?.AsCurve();
            if (a == null || b == null) return;
            var pa = a.Prims(intersectType == Intersect.ExtendThis || intersectType == Intersect.ExtendBoth);
            var pb = b.Prims(intersectType == Intersect.ExtendArgument || intersectType == Intersect.ExtendBoth);
            foreach (var x in pa)
                foreach (var y in pb)
                    foreach (var p in Prim.Cross(x, y))
                        if (!points.Any(q => q.DistanceTo(p) < 1e-8)) points.Add(p);
        }
    }

    public abstract class Curve : Entity
    {
        internal abstract List<Seg> Segs { get; }
        internal virtual bool IsClosedShape => Segs.Count > 0 && Segs[0].A.IsEqualTo(Segs[Segs.Count - 1].B);
        internal virtual List<Prim> Prims(bool extend)
        {
            var s = Segs; bool ext = extend && !IsClosedShape;
            return s.Select((g, i) => Prim.Of(g, ext && i == 0, ext && i == s.Count - 1)).ToList();
        }
        // parameter of fraction f along segment i; the default is the polyline rule (vertex index + fraction)
        internal virtual double ParamOf(int i, double f) => i + f;
        internal virtual void Locate(double param, out int i, out double f)
        {
            int n = Segs.Count;
            i = Math.Max(0, Math.Min(n - 1, (int)Math.Floor(param)));
            f = param - i;
        }
        public virtual Point3d StartPoint => Segs.Count == 0 ? Point3d.Origin : Segs[0].A;
        public virtual Point3d EndPoint => Segs.Count == 0 ? Point3d.Origin : Segs[Segs.Count - 1].B;
        public double StartParam => Segs.Count == 0 ? 0 : ParamOf(0, 0);
        public double EndParam => Segs.Count == 0 ? 0 : ParamOf(Segs.Count - 1, 1);
        internal double TotalLength => Segs.Sum(s => s.Length);
        public virtual double Area => Curve.AreaOf(Segs);
        internal static double AreaOf(List<Seg> segs)
        {
            double a = 0;
            if (segs.Count > 0) { Point3d e = segs[segs.Count - 1].B, b = segs[0].A; a += (e.X * b.Y - b.X * e.Y) / 2; }
            foreach (var s in segs)
            {
                a += (s.A.X * s.B.Y - s.B.X * s.A.Y) / 2;
                if (s.IsArc) { double r = s.Radius, t = s.Sweep; a += Math.Sign(t) * r * r * (Math.Abs(t) - Math.Sin(Math.Abs(t))) / 2; }
            }
            return Math.Abs(a);
        }
        /// <summary>
        /// A parameter beyond the curve is not rejected. Open curves here clamp it to the first or
        /// last segment and extrapolate along that segment, and circles wrap it around. For an open
        /// curve the library throws instead.
        /// </summary>
        public Point3d GetPointAtParameter(double value) { Locate(value, out int i, out double f); return Segs[i].At(f); }
        /// <summary>
        /// The result is the parameter of the nearest point on the curve, even when the given point
        /// lies off the curve, whereas the library throws for a point that is not on it.
        /// </summary>
        public double GetParameterAtPoint(Point3d point) { Nearest(point, out int i, out double f); return ParamOf(i, f); }
        internal double GetParameterAtDistance(double dist)
        {
            var s = Segs;
            for (int i = 0; i < s.Count; i++)
            {
                double l = s[i].Length;
                if (dist <= l || i == s.Count - 1) return ParamOf(i, l == 0 ? 0 : Math.Max(0, Math.Min(1, dist / l)));
                dist -= l;
            }
            return 0;
        }
        /// <summary>
        /// A distance below zero gives the start point and one past the length gives the end point,
        /// through the clamping in GetParameterAtDistance, while the library rejects such
        /// distances.
        /// </summary>
        public virtual Point3d GetPointAtDist(double value) => GetPointAtParameter(GetParameterAtDistance(value));
        public virtual Point3d GetClosestPointTo(Point3d givenPoint, bool extend)
        {
            if (extend)
            {
                var prims = Prims(true);
                if (prims.Count == 1 && (prims[0].Full || double.IsInfinity(prims[0].T0) || double.IsInfinity(prims[0].T1)))
                {
                    var p = prims[0];
                    if (p.Circ)
                    {
                        var c = p.S.Center; var v = new Vector3d(givenPoint.X - c.X, givenPoint.Y - c.Y, 0);
                        return v.Length == 0 ? p.S.A : c + v.GetNormal() * p.S.Radius;
                    }
                    double l2 = p.D.DotProduct(p.D);
                    double t = l2 == 0 ? 0 : (givenPoint - p.P).DotProduct(p.D) / l2;
                    return p.P + p.D * Math.Max(p.T0, Math.Min(p.T1, t));
                }
            }
            Nearest(givenPoint, out int i, out double f);
            return Segs[i].At(f);
        }
        internal void Nearest(Point3d p, out int index, out double frac)
        {
            index = 0; frac = 0; double best = double.MaxValue; var s = Segs;
            for (int i = 0; i < s.Count; i++)
            {
                double f = s[i].Nearest(p), d = s[i].At(f).DistanceTo(p);
                if (d < best - 1e-12) { best = d; index = i; frac = f; }
            }
        }
        internal override IEnumerable<Point3d> ExtentPoints() => Segs.SelectMany(s => s.ExtremePoints());
        // the points along the curve (arcs split), for polygon work; a closed shape ends on its first point
        internal List<Point3d> Ring()
        {
            var s = Segs; var pts = s.SelectMany(g => g.Tessellate()).ToList();
            if (pts.Count > 0) pts.Add(IsClosedShape ? pts[0] : s[s.Count - 1].B);
            return pts;
        }
    }

    public class Polyline : Curve
    {
        internal class V { public Point2d P; public double Bulge; }
        internal readonly List<V> verts = new List<V>();
        private bool closed;
        public Polyline() { }
        public int NumberOfVertices => verts.Count;
        public bool Closed { get => closed; set { CheckWrite(); closed = value; } }
        public double Elevation { get; set; }
        /// <summary>
        /// Normal is only stored. Segs and GetPoint3dAt place vertices at (x, y, Elevation) in
        /// world coordinates, while the library places them in the plane that Normal and Elevation
        /// define.
        /// </summary>
        public Vector3d Normal { get; set; } = Vector3d.ZAxis;
        public double Length => TotalLength;
        /// <summary>
        /// startWidth and endWidth are dropped here, whereas the library keeps a start and end
        /// width for each vertex.
        /// </summary>
        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        {
            CheckWrite();
            verts.Insert(index, new V { P = pt, Bulge = bulge });
        }
        public void RemoveVertexAt(int index) { CheckWrite(); verts.RemoveAt(index); }
        public Point2d GetPoint2dAt(int index) => verts[index].P;
        public Point3d GetPoint3dAt(int index) => new Point3d(verts[index].P.X, verts[index].P.Y, Elevation);
        public void SetPointAt(int index, Point2d pt) { CheckWrite(); verts[index].P = pt; }
        public double GetBulgeAt(int index) => verts[index].Bulge;
        public void SetBulgeAt(int index, double bulge) { CheckWrite(); verts[index].Bulge = bulge; }
        internal override List<Seg> Segs
        {
            get
            {
                var s = new List<Seg>();
                int n = verts.Count;
                for (int i = 0; i < (closed ? n : n - 1); i++) s.Add(new Seg(GetPoint3dAt(i), GetPoint3dAt((i + 1) % n), verts[i].Bulge));
                return s;
            }
        }
        internal override bool IsClosedShape => closed || base.IsClosedShape;
        internal void SetSegs(List<Seg> segs, bool close)
        {
            verts.Clear();
            foreach (var g in segs) verts.Add(new V { P = new Point2d(g.A.X, g.A.Y), Bulge = g.Bulge });
            if (!close && segs.Count > 0) verts.Add(new V { P = new Point2d(segs[segs.Count - 1].B.X, segs[segs.Count - 1].B.Y) });
            closed = close;
        }
        public override void TransformBy(Matrix3d m)
        {
            CheckWrite();
            var s = Segs.Select(g => g.Transformed(m)).ToList();
            if (s.Count == 0 && verts.Count == 1) { var p = m.Apply(GetPoint3dAt(0)); verts[0].P = new Point2d(p.X, p.Y); return; }
            bool c = closed;
            SetSegs(s, c);
            if (s.Count > 0) Elevation = s[0].A.Z;
        }
        // To and from a 2D polyline: vertices, bulges and closing; each keeps its own id.
        public void ConvertFrom(Entity entity, bool transferId)
        {
            CheckWrite();
            var p = entity as Polyline ?? ((Polyline2d)entity).Shape;
            verts.Clear();
            verts.AddRange(p.verts.Select(v => new V { P = v.P, Bulge = v.Bulge }));
            closed = p.closed;
        }
        public Polyline2d ConvertTo(bool transferId)
        {
            var p = new Polyline2d();
            p.Shape.ConvertFrom(this, transferId);
            return p;
        }
        public void JoinEntity(Entity entity)
        {
            CheckWrite();
            var c = entity.AsCurve();
            if (c == null || closed || verts.Count == 0) throw Err.Fail(Runtime.ErrorStatus.NotApplicable);
            var mine = Segs; var other = c.Segs;
            if (other.Count == 0) throw Err.Fail(Runtime.ErrorStatus.InvalidInput);
            var rev = Enumerable.Reverse(other).Select(g => g.Reversed).ToList();
            Point3d s0 = GetPoint3dAt(0), e0 = GetPoint3dAt(verts.Count - 1);
            var tol = new Tolerance(1e-8, 1e-6);
            List<Seg> joined;
            if (other[0].A.IsEqualTo(e0, tol)) joined = mine.Concat(other).ToList();
            else if (other[other.Count - 1].B.IsEqualTo(e0, tol)) joined = mine.Concat(rev).ToList();
            else if (other[other.Count - 1].B.IsEqualTo(s0, tol)) joined = other.Concat(mine).ToList();
            else if (other[0].A.IsEqualTo(s0, tol)) joined = rev.Concat(mine).ToList();
            else throw Err.Fail(Runtime.ErrorStatus.InvalidInput);
            double z = Elevation;
            SetSegs(joined, false);
            Elevation = z;
        }
        public override string Describe() =>
            "vertices " + string.Join(" ", verts.Select(v => v.P + (v.Bulge != 0 ? "b" + D(v.Bulge) : ""))) +
            (closed ? " closed" : " open") + (Elevation != 0 ? " elevation " + D(Elevation) : "") + Props();
    }

    /// <summary>
    /// There are no vertex sub-objects to enumerate here, unlike the library's Polyline2d, whose
    /// vertices are separate Vertex2d objects.
    /// </summary>
    public class Polyline2d : Curve
    {
        // The vertices, bulges and closing of a 2D polyline, kept as a lightweight polyline's.
        internal readonly Polyline Shape = new Polyline();
        internal override List<Seg> Segs => Shape.Segs;
        public override string Describe()
        {
            string d = Shape.Describe();
            return d.Substring(0, d.LastIndexOf(" layer ")) + Props();
        }
    }

    public class PolylineVertex3d : Entity
    {
        public PolylineVertex3d(Point3d position) { Position = position; }
        public Point3d Position { get; set; }
        public override void TransformBy(Matrix3d m) => Position = m.Apply(Position);
        internal override IEnumerable<Point3d> ExtentPoints() { yield return Position; }
        public override string Describe() => Position.ToString();
    }

    public class Polyline3d : Curve, IEnumerable<ObjectId>
    {
        private readonly List<PolylineVertex3d> vertices = new List<PolylineVertex3d>();
        private bool closed;
        public Polyline3d(Poly3dType type, Point3dCollection vertices, bool closed)
        {
            foreach (var p in vertices) this.vertices.Add(new PolylineVertex3d(p));
            this.closed = closed;
        }
        public bool Closed { get => closed; set { CheckWrite(); closed = value; } }
        internal override IEnumerable<DBObject> SubObjects => vertices;
        internal override List<Seg> Segs
        {
            get
            {
                var s = new List<Seg>(); var live = vertices.Where(v => !v.IsErased).ToList(); int n = live.Count;
                for (int i = 0; i < (closed ? n : n - 1); i++) s.Add(new Seg(live[i].Position, live[(i + 1) % n].Position, 0));
                return s;
            }
        }
        internal override bool IsClosedShape => closed || base.IsClosedShape;
        public override void TransformBy(Matrix3d m) { foreach (var v in vertices) v.TransformBy(m); }
        public IEnumerator<ObjectId> GetEnumerator() => vertices.Where(v => !v.IsErased).Select(v => v.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        public override string Describe() =>
            "vertices " + string.Join(" ", vertices.Select(v => v.Position.ToString())) + (closed ? " closed" : " open") + Props();
    }

    public class Line : Curve
    {
        public Line() { }
        public Line(Point3d pointer1, Point3d pointer2) { StartPoint = pointer1; EndPoint = pointer2; }
        public new Point3d StartPoint { get; set; }
        public new Point3d EndPoint { get; set; }
        public double Length => StartPoint.DistanceTo(EndPoint);
        public double Angle => new Vector2d(EndPoint.X - StartPoint.X, EndPoint.Y - StartPoint.Y).Angle;
        internal override List<Seg> Segs => new List<Seg> { new Seg(StartPoint, EndPoint, 0) };
        internal override double ParamOf(int i, double f) => f * Length;
        internal override void Locate(double param, out int i, out double f) { i = 0; f = Length == 0 ? 0 : param / Length; }
        public override void TransformBy(Matrix3d m) { StartPoint = m.Apply(StartPoint); EndPoint = m.Apply(EndPoint); }
        public override string Describe() => "from " + StartPoint + " to " + EndPoint + Props();
    }

    public class Arc : Curve
    {
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        public double StartAngle { get; set; }
        public double EndAngle { get; set; }
        internal double Sweep { get { double s = (EndAngle - StartAngle) % (2 * Math.PI); return s <= 0 ? s + 2 * Math.PI : s; } }
        Point3d PointAt(double a) => new Point3d(Center.X + Radius * Math.Cos(a), Center.Y + Radius * Math.Sin(a), Center.Z);
        internal override List<Seg> Segs => new List<Seg> { new Seg(PointAt(StartAngle), PointAt(StartAngle + Sweep), Math.Tan(Sweep / 4)) };
        internal override double ParamOf(int i, double f) => StartAngle + f * Sweep;
        internal override void Locate(double param, out int i, out double f) { i = 0; f = (param - StartAngle) / Sweep; }
        public override void TransformBy(Matrix3d m)
        {
            var s = Segs[0].Transformed(m);
            Center = s.Center; Radius = s.Radius;
            StartAngle = s.Bulge >= 0 ? Math.Atan2(s.A.Y - Center.Y, s.A.X - Center.X) : Math.Atan2(s.B.Y - Center.Y, s.B.X - Center.X);
            EndAngle = StartAngle + Sweep;
        }
        public override string Describe() => "center " + Center + " radius " + D(Radius) + " angles " + D(StartAngle) + " " + D(EndAngle) + Props();
    }

    public class Circle : Curve
    {
        public Circle() { }
        /// <summary>
        /// normal is ignored, so every circle here lies parallel to the XY plane at Center.Z. Arcs
        /// have no Normal at all and lie the same way, while the library's circles and arcs follow
        /// their normal.
        /// </summary>
        public Circle(Point3d center, Vector3d normal, double radius) { Center = center; Radius = radius; }
        public Point3d Center { get; set; }
        public double Radius { get; set; }
        internal override List<Seg> Segs
        {
            get
            {
                Point3d a = Center + new Vector3d(Radius, 0, 0), b = Center - new Vector3d(Radius, 0, 0);
                return new List<Seg> { new Seg(a, b, 1), new Seg(b, a, 1) };
            }
        }
        internal override bool IsClosedShape => true;
        internal override double ParamOf(int i, double f) => (i + f) * Math.PI;
        internal override void Locate(double param, out int i, out double f)
        {
            double p = ((param % (2 * Math.PI)) + 2 * Math.PI) % (2 * Math.PI) / Math.PI;
            i = p >= 1 ? 1 : 0; f = p - i;
        }
        public override void TransformBy(Matrix3d m) { Center = m.Apply(Center); Radius *= m.Scale; }
        public override string Describe() => "center " + Center + " radius " + D(Radius) + Props();
    }

    public class Ray : Curve
    {
        public Point3d BasePoint { get; set; }
        public Vector3d UnitDir { get; set; } = Vector3d.XAxis;
        public Point3d SecondPoint { get => BasePoint + UnitDir; set => UnitDir = (value - BasePoint).GetNormal(); }
        internal override List<Seg> Segs => new List<Seg> { new Seg(BasePoint, BasePoint + UnitDir, 0) };
        internal override List<Prim> Prims(bool extend) =>
            new List<Prim> { new Prim { P = BasePoint, D = UnitDir, T0 = 0, T1 = double.PositiveInfinity } };
        internal override double ParamOf(int i, double f) => f;
        internal override void Locate(double param, out int i, out double f) { i = 0; f = param; }
        public override Point3d GetPointAtDist(double value) => BasePoint + UnitDir.GetNormal() * value;
        public override Point3d GetClosestPointTo(Point3d p, bool extend) =>
            BasePoint + UnitDir * Math.Max(0, (p - BasePoint).DotProduct(UnitDir) / UnitDir.DotProduct(UnitDir));
        public override void TransformBy(Matrix3d m) { BasePoint = m.Apply(BasePoint); UnitDir = m.Apply(UnitDir).GetNormal(); }
        internal override IEnumerable<Point3d> ExtentPoints() => throw Err.Fail(Runtime.ErrorStatus.InvalidInput);
        public override string Describe() => "base " + BasePoint + " direction " + UnitDir + Props();
    }

    public class Xline : Curve
    {
        public Point3d BasePoint { get; set; }
        public Vector3d UnitDir { get; set; } = Vector3d.XAxis;
        public Point3d SecondPoint { get => BasePoint + UnitDir; set => UnitDir = (value - BasePoint).GetNormal(); }
        internal override List<Seg> Segs => new List<Seg> { new Seg(BasePoint, BasePoint + UnitDir, 0) };
        internal override List<Prim> Prims(bool extend) =>
            new List<Prim> { new Prim { P = BasePoint, D = UnitDir, T0 = double.NegativeInfinity, T1 = double.PositiveInfinity } };
        internal override double ParamOf(int i, double f) => f;
        internal override void Locate(double param, out int i, out double f) { i = 0; f = param; }
        public override Point3d GetPointAtDist(double value) => BasePoint + UnitDir.GetNormal() * value;
        public override Point3d GetClosestPointTo(Point3d p, bool extend) =>
            BasePoint + UnitDir * ((p - BasePoint).DotProduct(UnitDir) / UnitDir.DotProduct(UnitDir));
        public override void TransformBy(Matrix3d m) { BasePoint = m.Apply(BasePoint); UnitDir = m.Apply(UnitDir).GetNormal(); }
        internal override IEnumerable<Point3d> ExtentPoints() => throw Err.Fail(Runtime.ErrorStatus.InvalidInput);
        public override string Describe() => "base " + BasePoint + " direction " + UnitDir + Props();
    }
}
