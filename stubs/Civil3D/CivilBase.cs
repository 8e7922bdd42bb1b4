// Stand-in for Civil 3D's managed base classes (Autodesk.Civil.DatabaseServices.Entity/Feature) and the
// root enums of Autodesk.Civil that the plug-ins use; plus small internal helpers shared by the Civil stand-ins.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using AcEntity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace Autodesk.Civil
{
    public enum LinearUnitType { Millimeter, Centimeter, Decimeter, Meter, Kilometer, Inch, Foot, Yard, Mile }
    public enum AreaUnitType { SquareMeter, SquareKilometer, Hectare, SquareFoot, SquareYard, SquareMile, Acre }
    public enum VolumeUnitType { CubicMeter, CubicFoot, CubicYard }
    public enum SurfaceExtractionSettingsType { Model = 1 }
}

namespace Autodesk.Civil.DatabaseServices
{
    public class Entity : AcEntity
    {
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public string StyleName { get; set; } = "";
    }

    public class Feature : Entity { }

    internal static class CivilDb
    {
        // Appends a Civil entity to model space (and to the running transaction, if any).
        internal static ObjectId AddToModelSpace(Database db, AcEntity e)
        {
            var bt = (BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead);
            var ms = (BlockTableRecord)bt[BlockTableRecord.ModelSpace].GetObject(OpenMode.ForWrite);
            var id = ms.AppendEntity(e);
            db.TransactionManager.TopTransaction?.AddNewlyCreatedDBObject(e, true);
            return id;
        }

        internal static IEnumerable<T> All<T>(Database db) where T : DBObject =>
            db == null ? Enumerable.Empty<T>() : db.AllObjects.OfType<T>();

        internal static T Peek<T>(ObjectId id) where T : DBObject =>
            id.IsNull || id.Database == null ? null : id.Database.GetObjectByHandle(id.Handle.Value) as T;

        internal static ObjectIdCollection Ids(IEnumerable<DBObject> objs)
        {
            var c = new ObjectIdCollection();
            foreach (var o in objs) c.Add(o.ObjectId);
            return c;
        }
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    // Vertex lists of AutoCAD curves (arcs of polylines are split into chords); a closed curve repeats its first point.
    internal static class CurveGeometry
    {
        internal static IEnumerable<Autodesk.AutoCAD.Geometry.Point3d[]> Vertices(AcEntity e, double midOrdinate = 0.1)
        {
            var pts = new List<Autodesk.AutoCAD.Geometry.Point3d>();
            bool closed = false;
            switch (e)
            {
                case Polyline pl:
                    int n = pl.NumberOfVertices;
                    closed = pl.Closed;
                    for (int i = 0; i < n; i++)
                    {
                        var a = pl.GetPoint3dAt(i);
                        pts.Add(a);
                        if (i == n - 1 && !closed) break;
                        double bulge = pl.GetBulgeAt(i);
                        if (bulge != 0) pts.AddRange(ArcPoints(a, pl.GetPoint3dAt((i + 1) % n), bulge, midOrdinate));
                    }
                    break;
                case Polyline3d p3:
                    closed = p3.Closed;
                    foreach (ObjectId v in p3)
                    {
                        var vx = Peek<PolylineVertex3d>(v);
                        if (vx != null) pts.Add(vx.Position);
                    }
                    break;
                case Line ln:
                    pts.Add(ln.StartPoint); pts.Add(ln.EndPoint);
                    break;
                default:
                    yield break;
            }
            if (pts.Count < 2) yield break;
            if (closed && !pts[0].IsEqualTo(pts[pts.Count - 1])) pts.Add(pts[0]);
            yield return pts.ToArray();
        }

        private static T Peek<T>(ObjectId id) where T : DBObject => CivilDb.Peek<T>(id);

        // Intermediate points of a bulged segment, so that no chord departs from the arc more than midOrdinate.
        private static IEnumerable<Autodesk.AutoCAD.Geometry.Point3d> ArcPoints(Autodesk.AutoCAD.Geometry.Point3d a,
            Autodesk.AutoCAD.Geometry.Point3d b, double bulge, double midOrdinate)
        {
            double theta = 4 * System.Math.Atan(bulge), c = a.DistanceTo(b);
            if (c < 1e-12) yield break;
            double r = c / (2 * System.Math.Sin(System.Math.Abs(theta) / 2));
            double h = (c / 2) / System.Math.Tan(theta / 2);
            double mx = (a.X + b.X) / 2, my = (a.Y + b.Y) / 2, nx = -(b.Y - a.Y) / c, ny = (b.X - a.X) / c;
            double cx = mx + nx * h, cy = my + ny * h;
            double step = midOrdinate > 0 && midOrdinate < r ? 2 * System.Math.Acos(1 - midOrdinate / r) : System.Math.PI / 8;
            int k = System.Math.Max(2, System.Math.Min(64, (int)System.Math.Ceiling(System.Math.Abs(theta) / System.Math.Min(step, System.Math.PI / 8))));
            double a0 = System.Math.Atan2(a.Y - cy, a.X - cx);
            for (int i = 1; i < k; i++)
            {
                double t = a0 + theta * i / k;
                yield return new Autodesk.AutoCAD.Geometry.Point3d(cx + r * System.Math.Cos(t), cy + r * System.Math.Sin(t), a.Z);
            }
        }
    }
}
