// Stand-in for AutoCAD's regions (Autodesk.AutoCAD.DatabaseServices.Region) and boundary representation
// (Autodesk.AutoCAD.BoundaryRepresentation); the polygon work is done by NetTopologySuite.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using NetTopologySuite.Algorithm.Locate;
using NetTopologySuite.Geometries;
using NtsGeometry = NetTopologySuite.Geometries.Geometry;
using NetTopologySuite.Geometries.Utilities;
using NetTopologySuite.Operation.Polygonize;
using static Autodesk.AutoCAD.Geometry.Fmt;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum BooleanOperationType { BoolUnite = 0, BoolIntersect = 1, BoolSubtract = 2 }

    /// <summary>
    /// Only Centroid is filled in this stub, while AutoCAD's RegionAreaProperties also carries
    /// values such as area, perimeter and moments of inertia.
    /// </summary>
    public struct RegionAreaProperties
    {
        public Point2d Centroid { get; internal set; }
    }

    public class Region : Entity
    {
        internal static readonly GeometryFactory Gf = new GeometryFactory();
        internal NtsGeometry Shape = Gf.CreatePolygon();
        public Region() { }

        public static DBObjectCollection CreateFromCurves(DBObjectCollection curveSegments)
        {
            var res = new DBObjectCollection();
            var open = new List<NtsGeometry>();
            foreach (var o in curveSegments)
            {
                var c = (o as Entity)?.AsCurve();
                if (c == null) throw Err.Fail(Runtime.ErrorStatus.NotApplicable);
                var ring = c.Ring().Select(p => new Coordinate(p.X, p.Y)).ToArray();
                if (c.IsClosedShape && ring.Length >= 4)
                {
                    var g = GeometryFixer.Fix(Gf.CreatePolygon(ring));
                    if (g.Area > 0) res.Add(new Region { Shape = g });
                }
                else if (ring.Length >= 2) open.Add(Gf.CreateLineString(ring));
            }
            if (open.Count > 1)
            {
                // open curves meeting end to end close loops
                var pz = new Polygonizer();
                pz.Add(Gf.BuildGeometry(open).Union());
                foreach (var p in pz.GetPolygons()) res.Add(new Region { Shape = p });
            }
            return res;
        }

        public void BooleanOperation(BooleanOperationType operation, Region otherRegion)
        {
            CheckWrite();
            var o = otherRegion.Shape;
            Shape = operation == BooleanOperationType.BoolUnite ? Shape.Union(o)
                : operation == BooleanOperationType.BoolIntersect ? Shape.Intersection(o) : Shape.Difference(o);
            Shape = Gf.BuildGeometry(Polygons(Shape));
            otherRegion.Shape = Gf.CreatePolygon();
        }

        internal static List<NtsGeometry> Polygons(NtsGeometry g) =>
            Enumerable.Range(0, g.NumGeometries).Select(g.GetGeometryN).Where(x => x is Polygon && x.Area > 0).ToList();

        public double Area => Shape.Area;

        public RegionAreaProperties AreaProperties(Point3d origin, Vector3d xAxis, Vector3d yAxis)
        {
            var c = Shape.Centroid;
            var v = new Vector3d(c.X - origin.X, c.Y - origin.Y, 0);
            return new RegionAreaProperties { Centroid = new Point2d(v.DotProduct(xAxis.GetNormal()), v.DotProduct(yAxis.GetNormal())) };
        }

        // several faces explode into one region each; one face explodes into the lines of its loops
        public override void Explode(DBObjectCollection entitySet)
        {
            var faces = Polygons(Shape);
            if (faces.Count > 1) { foreach (var f in faces) entitySet.Add(new Region { Shape = f, Layer = Layer, Color = Color }); return; }
            foreach (Polygon p in faces)
                foreach (var ring in new[] { p.ExteriorRing }.Concat(p.InteriorRings))
                {
                    var cs = ring.Coordinates;
                    for (int i = 0; i + 1 < cs.Length; i++)
                        entitySet.Add(new Line(new Point3d(cs[i].X, cs[i].Y, 0), new Point3d(cs[i + 1].X, cs[i + 1].Y, 0)) { Layer = Layer, Color = Color });
                }
        }

        /// <summary>
        /// There is no write check here, unlike AutoCAD, which throws when the entity is not open
        /// for write. Only X and Y are kept after the transform, so a region cannot leave the XY
        /// plane as it can in AutoCAD.
        /// </summary>
        public override void TransformBy(Matrix3d m)
        {
            Shape = Shape.Copy();
            Shape.Apply(new Mover(m));
            Shape.GeometryChanged();
        }
        private class Mover : IEntireCoordinateSequenceFilter
        {
            private readonly Matrix3d m;
            public Mover(Matrix3d m) { this.m = m; }
            public void Filter(CoordinateSequence seq)
            {
                for (int i = 0; i < seq.Count; i++)
                {
                    var p = m.Apply(new Point3d(seq.GetX(i), seq.GetY(i), 0));
                    seq.SetX(i, p.X); seq.SetY(i, p.Y);
                }
            }
            public bool Done => true;
            public bool GeometryChanged => true;
        }
        internal override IEnumerable<Point3d> ExtentPoints() => Shape.Coordinates.Select(c => new Point3d(c.X, c.Y, 0));
        public override string Describe()
        {
            var c = Shape.IsEmpty ? null : Shape.Centroid;
            return "area " + D(Area) + (c == null ? "" : " centroid (" + D(c.X) + "," + D(c.Y) + ")") + " faces " + Polygons(Shape).Count + Props();
        }
    }
}

namespace Autodesk.AutoCAD.BoundaryRepresentation
{
    public enum PointContainment { Inside = 0, OnBoundary = 1, Outside = 2 }

    public class BrepEntity : IDisposable { public void Dispose() { } }
    public class Face : BrepEntity { }
    public class Edge : BrepEntity { }

    public class Brep : IDisposable
    {
        private readonly NtsGeometry shape;
        public Brep(Entity entity)
        {
            // Only a Region is accepted in this stub, while AutoCAD's Brep also takes solids and
            // surfaces.
            shape = (entity as Region)?.Shape ?? throw Err.Fail(Runtime.ErrorStatus.NotApplicable);
        }
        public BrepEntity GetPointContainment(Point3d point, out PointContainment containment)
        {
            var loc = new IndexedPointInAreaLocator(shape).Locate(new Coordinate(point.X, point.Y));
            containment = loc == Location.Interior ? PointContainment.Inside : loc == Location.Boundary ? PointContainment.OnBoundary : PointContainment.Outside;
            // A fresh, empty Face or Edge is returned here, not the topology object that holds the
            // point as in AutoCAD.
            return loc == Location.Interior ? (BrepEntity)new Face() : loc == Location.Boundary ? new Edge() : null;
        }
        public void Dispose() { }
    }
}
