// Stand-in only (no Civil 3D counterpart): factory methods the host calls to load surfaces, sites and feature lines
// from a drawing file, and to change a surface point (so that Database.ObjectModified fires for the surface).
//   ObjectId AddTinSurface(Database db, string name, IEnumerable<Point3d> points, string style = null, string layer = "0")
//        (TIN by Delaunay triangulation; a style name not in the drawing is added as a surface style)
//   void AddSurfaceBoundary(ObjectId surface, SurfaceBoundaryType type, IEnumerable<Point3d> vertices)
//        (same as TinSurface.BoundariesDefinition.AddBoundaries(points, 0.1, type, true); read back via BoundariesDefinition)
//   IList<Point3d> GetSurfacePoints(ObjectId surface)          (the input points, in order)
//   void SetSurfacePointElevation(ObjectId surface, int index, double z)
//        (outside a transaction: open/close, ObjectModified fires at Close() with no transaction active, as for an edit
//         in the drawing; inside one: opened for write in it. The surface is re-triangulated on next use)
//   ObjectId AddSite(Database db, string name)
//   ObjectId AddFeatureLine(Database db, string name, IEnumerable<Point3d> points, ObjectId siteId /*Null = siteless*/, string layer = "0")
//        (read back: FeatureLine.GetPoints(FeatureLinePointType.AllPoints), Name, SiteId; Site.Name; Surface.StyleName)
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;

namespace Autodesk.Civil.ApplicationServices
{
    public static partial class CivilHostApi
    {
        public static ObjectId AddTinSurface(Database db, string name, IEnumerable<Point3d> points, string style = null, string layer = "0")
        {
            var styles = SurfaceStyle.All(db);
            if (!string.IsNullOrEmpty(style) && !styles.Any(s => s.Name == style)) db.AddDBObject(new SurfaceStyle { Name = style });
            var surf = new TinSurface { Name = name, Layer = layer ?? "0", StyleName = string.IsNullOrEmpty(style) ? styles[0].Name : style };
            surf.Points.AddRange(points);
            return CivilDb.AddToModelSpace(db, surf);
        }

        public static void AddSurfaceBoundary(ObjectId surface, SurfaceBoundaryType type, IEnumerable<Point3d> vertices) =>
            Change(surface, s => s.BoundariesDefinition.AddBoundaries(new Point3dCollection(vertices.ToArray()), 0.1, type, true));

        public static IList<Point3d> GetSurfacePoints(ObjectId surface) => Tin(surface).Points.ToList();

        public static void SetSurfacePointElevation(ObjectId surface, int index, double z) =>
            Change(surface, s => { var p = s.Points[index]; s.Points[index] = new Point3d(p.X, p.Y, z); s.Changed(); });

        public static ObjectId AddSite(Database db, string name)
        {
            if (CivilDb.All<Site>(db).Any(s => s.Name == name)) throw new ArgumentException("A site named \"" + name + "\" exists.");
            return db.AddDBObject(new Site { Name = name });
        }

        public static ObjectId AddFeatureLine(Database db, string name, IEnumerable<Point3d> points, ObjectId siteId, string layer = "0")
        {
            var f = new FeatureLine { Name = name, SiteId = siteId, Layer = layer ?? "0" };
            f.Points.AddRange(points);
            if (f.Points.Count < 2) throw new ArgumentException("A feature line needs two points.");
            return CivilDb.AddToModelSpace(db, f);
        }

        private static TinSurface Tin(ObjectId id) =>
            CivilDb.Peek<TinSurface>(id) ?? throw new ArgumentException("Object " + id + " is not a TIN surface.");

        // Inside a transaction: opened for write in it. Outside: open/close, as an edit in the drawing does, so that
        // Close() raises ObjectModified (with no transaction active).
        private static void Change(ObjectId surface, Action<TinSurface> change)
        {
            Tin(surface);
            var tr = surface.Database.TransactionManager.TopTransaction;
            if (tr != null) { change((TinSurface)tr.GetObject(surface, OpenMode.ForWrite)); return; }
            var s = (TinSurface)surface.Open(OpenMode.ForWrite);
            try { change(s); } finally { s.Close(); }
        }
    }
}
