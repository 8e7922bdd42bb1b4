// Stand-in for Civil 3D's TIN engine: planar facets (Delaunay triangles or overlay pieces) with elevation lookup,
// border, bounded volumes and contours, computed with NetTopologySuite.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using NetTopologySuite.Geometries;
using NetTopologySuite.Geometries.Utilities;
using NetTopologySuite.Index.Strtree;
using NetTopologySuite.Operation.Linemerge;
using NetTopologySuite.Operation.Union;
using NetTopologySuite.Triangulate;

namespace Autodesk.Civil.DatabaseServices
{
    internal sealed class Facet
    {
        public Polygon Poly;
        public double A, B, C; // z = A*x + B*y + C
        public double Z(double x, double y) => A * x + B * y + C;
    }

    internal sealed class TinModel
    {
        internal static readonly GeometryFactory GF = new GeometryFactory();
        public readonly List<Facet> Facets;
        public readonly Geometry Domain;
        private readonly STRtree<Facet> index = new STRtree<Facet>();

        private TinModel(List<Facet> facets, Geometry domain)
        {
            Facets = facets;
            Domain = domain;
            foreach (var f in facets) index.Insert(f.Poly.EnvelopeInternal, f);
            index.Build();
        }

        public static readonly TinModel Empty = new TinModel(new List<Facet>(), GF.CreatePolygon());

        // TIN from points (+ breaklines as constraints), clipped by boundaries (outer: keep inside, hide: cut out).
        public static TinModel Build(IEnumerable<Point3d> pointsIn, IEnumerable<Point3d[]> breaklinesIn, IEnumerable<SurfaceBoundary> boundaries)
        {
            var points = pointsIn.ToList(); var breaklines = breaklinesIn.ToList();
            // with breaklines every coordinate is snapped to 1e-6 so that the noded constraints find their elevations
            if (breaklines.Count > 0)
            {
                points = points.Select(Snap3).ToList();
                breaklines = breaklines.Select(b => b.Select(Snap3).ToArray()).ToList();
            }
            var z = new Dictionary<(double, double), double>();
            foreach (var p in points) z[(p.X, p.Y)] = p.Z;
            foreach (var bl in breaklines) foreach (var p in bl) z[(p.X, p.Y)] = p.Z;
            if (z.Count < 3) return Empty;
            var sites = GF.CreateMultiPointFromCoords(z.Keys.Select(k => new Coordinate(k.Item1, k.Item2)).ToArray());
            Geometry tris = null;
            var lines = breaklines.Where(b => b.Length > 1)
                .Select(b => GF.CreateLineString(b.Select(p => new Coordinate(p.X, p.Y)).ToArray())).ToArray();
            if (lines.Length > 0)
            {
                try
                {
                    var noded = NetTopologySuite.Operation.OverlayNG.UnaryUnionNG.Union((Geometry)GF.CreateMultiLineString(lines), new PrecisionModel(1e6));
                    var cb = new ConformingDelaunayTriangulationBuilder { Tolerance = 1e-6 };
                    cb.SetSites(sites);
                    cb.Constraints = noded;
                    tris = cb.GetTriangles(GF);
                }
                catch (Exception) { tris = null; } // constraints the triangulator cannot honour: plain Delaunay of the vertices
            }
            if (tris == null)
            {
                var db = new DelaunayTriangulationBuilder();
                db.SetSites(sites);
                tris = db.GetTriangles(GF);
            }
            var segs = breaklines.SelectMany(b => b.Zip(b.Skip(1), (a, c) => (a, c))).ToList();
            double Zof(Coordinate c)
            {
                if (z.TryGetValue((c.X, c.Y), out var v)) return v;
                // a point the conforming triangulation added on a breakline: interpolate along the nearest segment
                double best = double.MaxValue, zz = 0;
                foreach (var (a, b) in segs)
                {
                    double dx = b.X - a.X, dy = b.Y - a.Y, l2 = dx * dx + dy * dy;
                    double t = l2 == 0 ? 0 : Math.Max(0, Math.Min(1, ((c.X - a.X) * dx + (c.Y - a.Y) * dy) / l2));
                    double px = a.X + t * dx - c.X, py = a.Y + t * dy - c.Y, d = px * px + py * py;
                    if (d < best) { best = d; zz = a.Z + t * (b.Z - a.Z); }
                }
                return zz;
            }
            var facets = new List<Facet>();
            for (int i = 0; i < tris.NumGeometries; i++)
            {
                var t = (Polygon)tris.GetGeometryN(i);
                var c = t.ExteriorRing.Coordinates;
                var f = Plane(c[0], Zof(c[0]), c[1], Zof(c[1]), c[2], Zof(c[2]));
                if (f == null) continue;
                f.Poly = t;
                facets.Add(f);
            }
            Geometry domain = sites.ConvexHull();
            var outer = boundaries.Where(b => b.BoundaryType == SurfaceBoundaryType.Outer).Select(b => (Geometry)b.Polygon()).ToList();
            var hide = boundaries.Where(b => b.BoundaryType == SurfaceBoundaryType.Hide).Select(b => (Geometry)b.Polygon()).ToList();
            if (outer.Count == 0 && hide.Count == 0) return new TinModel(facets, domain);
            if (outer.Count > 0) domain = domain.Intersection(CascadedPolygonUnion.Union(outer));
            if (hide.Count > 0) domain = domain.Difference(CascadedPolygonUnion.Union(hide));
            domain = NetTopologySuite.Simplify.DouglasPeuckerSimplifier.Simplify(domain, 1e-9);
            return new TinModel(Clip(facets, domain), domain);
        }

        // Volume model: elevation = compare - base on the overlay of both facet sets.
        public static TinModel Difference(TinModel bas, TinModel cmp)
        {
            var facets = new List<Facet>();
            foreach (var bf in bas.Facets)
            {
                var bc = Convex(bf.Poly);
                foreach (var cf in cmp.index.Query(bf.Poly.EnvelopeInternal))
                {
                    if (!bf.Poly.EnvelopeInternal.Intersects(cf.Poly.EnvelopeInternal)) continue;
                    var cc = Convex(cf.Poly);
                    IEnumerable<Polygon> pieces;
                    if (bc != null && cc != null)
                    {
                        var r = ClipConvex(bc, cc);
                        pieces = r == null ? Enumerable.Empty<Polygon>() : new[] { r };
                    }
                    else pieces = Polygons(bf.Poly.Intersection(cf.Poly));
                    foreach (var p in pieces)
                        facets.Add(new Facet { Poly = p, A = cf.A - bf.A, B = cf.B - bf.B, C = cf.C - bf.C });
                }
            }
            var domain = bas.Domain.Intersection(cmp.Domain);
            return new TinModel(facets, NetTopologySuite.Simplify.DouglasPeuckerSimplifier.Simplify(domain, 1e-9));
        }

        // The ring of a convex polygon without holes, counter-clockwise and not closed; null if not convex.
        private static Coordinate[] Convex(Polygon p)
        {
            if (p.NumInteriorRings > 0) return null;
            var c = p.ExteriorRing.Coordinates.Take(p.ExteriorRing.NumPoints - 1).ToList();
            if (NetTopologySuite.Algorithm.Orientation.IsCCW(p.ExteriorRing.Coordinates) == false) c.Reverse();
            for (int i = 0; i < c.Count; i++)
            {
                Coordinate a = c[i], b = c[(i + 1) % c.Count], d = c[(i + 2) % c.Count];
                if ((b.X - a.X) * (d.Y - b.Y) - (b.Y - a.Y) * (d.X - b.X) < -1e-12) return null;
            }
            return c.ToArray();
        }

        // Sutherland-Hodgman clipping of one convex ring by another.
        private static Polygon ClipConvex(Coordinate[] subject, Coordinate[] clip)
        {
            var output = subject.ToList();
            for (int i = 0; i < clip.Length && output.Count > 0; i++)
            {
                Coordinate a = clip[i], b = clip[(i + 1) % clip.Length];
                double Side(Coordinate p) => (b.X - a.X) * (p.Y - a.Y) - (b.Y - a.Y) * (p.X - a.X);
                var input = output; output = new List<Coordinate>();
                for (int j = 0; j < input.Count; j++)
                {
                    Coordinate p = input[j], q = input[(j + 1) % input.Count];
                    double sp = Side(p), sq = Side(q);
                    if (sp >= 0) output.Add(p);
                    if ((sp >= 0) != (sq >= 0))
                    {
                        double t = sp / (sp - sq);
                        output.Add(new Coordinate(p.X + t * (q.X - p.X), p.Y + t * (q.Y - p.Y)));
                    }
                }
            }
            if (output.Count < 3) return null;
            output.Add(output[0].Copy());
            var poly = GF.CreatePolygon(output.ToArray());
            return poly.Area > 1e-10 ? poly : null;
        }

        private static List<Facet> Clip(List<Facet> facets, Geometry domain)
        {
            var prep = NetTopologySuite.Geometries.Prepared.PreparedGeometryFactory.Prepare(domain);
            var res = new List<Facet>();
            foreach (var f in facets)
            {
                if (prep.Contains(f.Poly)) { res.Add(f); continue; }
                if (!prep.Intersects(f.Poly)) continue;
                foreach (var p in Polygons(f.Poly.Intersection(domain)))
                    res.Add(new Facet { Poly = p, A = f.A, B = f.B, C = f.C });
            }
            return res;
        }

        internal static IEnumerable<Polygon> Polygons(Geometry g)
        {
            for (int i = 0; i < g.NumGeometries; i++)
            {
                var e = g.GetGeometryN(i);
                if (e is Polygon p && p.Area > 1e-10) yield return p;
                else if (e is GeometryCollection) foreach (var q in Polygons(e)) yield return q;
            }
        }

        private static Facet Plane(Coordinate p, double zp, Coordinate q, double zq, Coordinate r, double zr)
        {
            double ux = q.X - p.X, uy = q.Y - p.Y, uz = zq - zp, vx = r.X - p.X, vy = r.Y - p.Y, vz = zr - zp;
            double nz = ux * vy - uy * vx;
            if (Math.Abs(nz) < 1e-12) return null;
            double nx = uy * vz - uz * vy, ny = uz * vx - ux * vz;
            double a = -nx / nz, b = -ny / nz;
            return new Facet { A = a, B = b, C = zp - a * p.X - b * p.Y };
        }

        public bool TryElevation(double x, double y, out double z)
        {
            // within 1e-6: parcel vertices and breakline points are snapped to a 1e-6 grid, so a point on a boundary may lie just off it
            var env = new Envelope(x - 1e-6, x + 1e-6, y - 1e-6, y + 1e-6);
            var cands = index.Query(env);
            var pt = GF.CreatePoint(new Coordinate(x, y));
            foreach (var f in cands)
                if (f.Poly.Covers(pt)) { z = f.Z(x, y); return true; }
            foreach (var f in cands)
                if (f.Poly.Distance(pt) < 1e-6) { z = f.Z(x, y); return true; }
            z = 0;
            return false;
        }

        public double Elevation(double x, double y)
        {
            if (TryElevation(x, y, out var z)) return z;
            throw new ArgumentException("Point (" + x + ", " + y + ") is not on the surface.");
        }

        // Rings of the surface's outline: exterior rings, then holes.
        public List<Coordinate[]> BorderRings()
        {
            var res = new List<Coordinate[]>();
            foreach (var p in Polygons(Domain))
            {
                res.Add(p.ExteriorRing.Coordinates);
                foreach (var h in p.InteriorRings) res.Add(h.Coordinates);
            }
            return res;
        }

        internal static Polygon Region(IEnumerable<Point3d> pts)
        {
            var c = pts.Select(p => new Coordinate(p.X, p.Y)).ToList();
            if (c.Count > 0 && !c[0].Equals2D(c[c.Count - 1])) c.Add(c[0].Copy());
            if (c.Count < 4) throw new ArgumentException("The polygon needs at least three points.");
            Geometry g = GF.CreatePolygon(c.ToArray());
            if (!g.IsValid) g = GeometryFixer.Fix(g);
            var polys = Polygons(g).ToArray();
            if (polys.Length == 0) throw new ArgumentException("The polygon has no area.");
            return polys.Length == 1 ? polys[0] : (Polygon)polys.OrderByDescending(p => p.Area).First();
        }

        // Cut (surface below datum) and fill (surface above datum) inside the region.
        public void Volumes(Polygon region, double datum, out double cut, out double fill)
        {
            cut = fill = 0;
            var prep = NetTopologySuite.Geometries.Prepared.PreparedGeometryFactory.Prepare(region);
            foreach (var f in index.Query(region.EnvelopeInternal))
            {
                if (!prep.Intersects(f.Poly)) continue;
                var piece = prep.Contains(f.Poly) ? f.Poly : f.Poly.Intersection(region);
                foreach (var p in Polygons(piece))
                {
                    var coords = p.ExteriorRing.Coordinates;
                    bool anyPos = coords.Any(c => f.Z(c.X, c.Y) - datum > 1e-12), anyNeg = coords.Any(c => f.Z(c.X, c.Y) - datum < -1e-12);
                    if (!anyNeg) fill += Integral(p, f, datum);
                    else if (!anyPos) cut -= Integral(p, f, datum);
                    else
                    {
                        foreach (var q in Polygons(p.Intersection(HalfPlane(p.EnvelopeInternal, f, datum, 1)))) fill += Integral(q, f, datum);
                        foreach (var q in Polygons(p.Intersection(HalfPlane(p.EnvelopeInternal, f, datum, -1)))) cut -= Integral(q, f, datum);
                    }
                }
            }
        }

        private static double Integral(Polygon p, Facet f, double datum)
        {
            var c = p.Centroid.Coordinate;
            return p.Area * (f.Z(c.X, c.Y) - datum);
        }

        // The part of the (enlarged) envelope where sign*(z - datum) >= 0.
        private static Polygon HalfPlane(Envelope e, Facet f, double datum, int sign)
        {
            double m = Math.Max(e.Width, e.Height) + 1;
            var box = new[] { new Coordinate(e.MinX - m, e.MinY - m), new Coordinate(e.MaxX + m, e.MinY - m),
                new Coordinate(e.MaxX + m, e.MaxY + m), new Coordinate(e.MinX - m, e.MaxY + m) };
            var res = new List<Coordinate>();
            for (int i = 0; i < 4; i++)
            {
                var a = box[i]; var b = box[(i + 1) % 4];
                double fa = sign * (f.Z(a.X, a.Y) - datum), fb = sign * (f.Z(b.X, b.Y) - datum);
                if (fa >= 0) res.Add(a);
                if ((fa >= 0) != (fb >= 0))
                {
                    double t = fa / (fa - fb);
                    res.Add(new Coordinate(a.X + t * (b.X - a.X), a.Y + t * (b.Y - a.Y)));
                }
            }
            if (res.Count < 3) return GF.CreatePolygon();
            res.Add(res[0].Copy());
            return GF.CreatePolygon(res.ToArray());
        }

        // Contour lines at the given level, merged into polylines (z = level).
        public List<Coordinate[]> Contours(double level)
        {
            var merger = new LineMerger();
            var pool = new Dictionary<(long, long), List<Coordinate>>();
            Coordinate Unify(double x, double y)
            {
                // crossings of one edge computed from two facets differ in the last bits: reuse a point within 1e-5
                const double cell = 1e-5, tol = 1e-5;
                long gx = (long)Math.Floor(x / cell), gy = (long)Math.Floor(y / cell);
                for (long i = gx - 1; i <= gx + 1; i++)
                    for (long j = gy - 1; j <= gy + 1; j++)
                        if (pool.TryGetValue((i, j), out var l))
                            foreach (var q in l) if (Math.Abs(q.X - x) <= tol && Math.Abs(q.Y - y) <= tol) return q;
                var c = new Coordinate(x, y);
                if (!pool.TryGetValue((gx, gy), out var list)) pool[(gx, gy)] = list = new List<Coordinate>();
                list.Add(c);
                return c;
            }
            foreach (var f in Facets)
            {
                var rings = new List<LineString> { f.Poly.ExteriorRing };
                rings.AddRange(f.Poly.InteriorRings);
                var hits = new List<Coordinate>();
                foreach (var ring in rings)
                {
                    var c = ring.Coordinates;
                    for (int i = 0; i + 1 < c.Length; i++)
                    {
                        var a = c[i]; var b = c[i + 1];
                        if (a.X > b.X || (a.X == b.X && a.Y > b.Y)) { var t0 = a; a = b; b = t0; }
                        double fa = Level(f.Z(a.X, a.Y) - level), fb = Level(f.Z(b.X, b.Y) - level);
                        if ((fa >= 0) == (fb >= 0)) continue;
                        double t = fa / (fa - fb);
                        hits.Add(Unify(a.X + t * (b.X - a.X), a.Y + t * (b.Y - a.Y)));
                    }
                }
                if (hits.Count < 2) continue;
                double dx = -f.B, dy = f.A;
                hits = hits.OrderBy(h => h.X * dx + h.Y * dy).ToList();
                for (int i = 0; i + 1 < hits.Count; i += 2)
                    if (!ReferenceEquals(hits[i], hits[i + 1])) merger.Add(GF.CreateLineString(new[] { hits[i].Copy(), hits[i + 1].Copy() }));
            }
            return merger.GetMergedLineStrings().Select(g => g.Coordinates.Select(c => new Coordinate(c.X, c.Y)).ToArray()).ToList();
        }

        private static double Level(double d) => Math.Abs(d) < 1e-9 ? 0 : d;
        private static double Snap(double v) => Math.Round(v * 1e6) / 1e6;
        private static Point3d Snap3(Point3d p) => new Point3d(Snap(p.X), Snap(p.Y), p.Z);
    }
}
