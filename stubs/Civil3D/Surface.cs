// Stand-in for Civil 3D's surfaces (Autodesk.Civil.DatabaseServices): Surface, TinSurface, TinVolumeSurface,
// boundary definitions and SurfaceVolumeInfo. The geometry work is in SurfaceModel.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using NetTopologySuite.Geometries;
using AcEntity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace Autodesk.Civil
{
    public enum SurfaceBoundaryType { Outer = 0, Hide = 1, Show = 2, DataClip = 3 }
}

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>
    /// This stub keeps only Cut and Fill, while the Civil 3D struct also reports a Net volume.
    /// </summary>
    public struct SurfaceVolumeInfo
    {
        internal SurfaceVolumeInfo(double cut, double fill) { Cut = cut; Fill = fill; }
        public double Cut { get; }
        public double Fill { get; }
    }

    public class SurfaceBoundary
    {
        internal SurfaceBoundary(SurfaceBoundaryType type, Point3d[] vertices) { BoundaryType = type; points = vertices; }
        private readonly Point3d[] points;
        public SurfaceBoundaryType BoundaryType { get; }
        public Point3dCollection Vertices => new Point3dCollection(points);
        internal Polygon Polygon() => TinModel.Region(points);
    }

    // One "add boundaries" operation of a surface definition: its type and its boundaries.
    public class SurfaceOperationAddBoundary : IEnumerable<SurfaceBoundary>
    {
        internal readonly List<SurfaceBoundary> Items = new List<SurfaceBoundary>();
        internal SurfaceOperationAddBoundary(SurfaceBoundaryType type) { BoundaryType = type; }
        public SurfaceBoundaryType BoundaryType { get; }
        public IEnumerator<SurfaceBoundary> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class SurfaceDefinitionBoundaries : IEnumerable<SurfaceOperationAddBoundary>
    {
        private readonly Surface owner;
        private readonly List<SurfaceOperationAddBoundary> ops = new List<SurfaceOperationAddBoundary>();
        internal SurfaceDefinitionBoundaries(Surface s) { owner = s; }
        public int Count => ops.Count;
        public SurfaceOperationAddBoundary this[int index] => ops[index];
        public IEnumerator<SurfaceOperationAddBoundary> GetEnumerator() => ops.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal IEnumerable<SurfaceBoundary> All => ops.SelectMany(o => o.Items);

        /// <summary>
        /// Neither AddBoundaries overload in this stub reads useNonDestructiveBreakline, while in
        /// Civil 3D it decides whether triangles crossing the boundary are clipped along it or
        /// dropped.
        /// </summary>
        public SurfaceOperationAddBoundary AddBoundaries(Point3dCollection points, double midOrdinateDistance,
            SurfaceBoundaryType type, bool useNonDestructiveBreakline)
        {
            if (!owner.IsWriteEnabled) throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotOpenForWrite);
            var op = new SurfaceOperationAddBoundary(type);
            op.Items.Add(new SurfaceBoundary(type, points.ToArray()));
            ops.Add(op);
            owner.Changed();
            return op;
        }

        public SurfaceOperationAddBoundary AddBoundaries(ObjectIdCollection entities, double midOrdinateDistance,
            SurfaceBoundaryType type, bool useNonDestructiveBreakline)
        {
            if (!owner.IsWriteEnabled) throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotOpenForWrite);
            var op = new SurfaceOperationAddBoundary(type);
            foreach (ObjectId id in entities)
                foreach (var ring in CurveGeometry.Vertices(CivilDb.Peek<AcEntity>(id), midOrdinateDistance))
                    op.Items.Add(new SurfaceBoundary(type, ring));
            ops.Add(op);
            owner.Changed();
            return op;
        }
    }

    public abstract class Surface : Feature
    {
        internal int Version;
        private TinModel model;
        private int modelVersion = -1;
        protected Surface() { BoundariesDefinition = new SurfaceDefinitionBoundaries(this); }

        public SurfaceDefinitionBoundaries BoundariesDefinition { get; }

        internal abstract TinModel BuildModel();
        internal virtual int SourceVersion => Version;
        internal TinModel Model
        {
            get
            {
                int v = SourceVersion;
                if (model == null || modelVersion != v) { model = BuildModel(); modelVersion = v; }
                return model;
            }
        }
        internal void Changed() => Version++;

        public double FindElevationAtXY(double x, double y) => Model.Elevation(x, y);

        public SurfaceVolumeInfo GetBoundedVolumes(Point3dCollection polygon, double datumElevation)
        {
            Model.Volumes(TinModel.Region(polygon), datumElevation, out var cut, out var fill);
            return new SurfaceVolumeInfo(cut, fill);
        }

        // Border polylines in model space: 3D polylines at the surface's elevations (Model) or flat (Plan), ending on their first vertex (a 2D copy made from the vertices alone closes).
        public ObjectIdCollection ExtractBorder(SurfaceExtractionSettingsType settingsType)
        {
            var ids = new ObjectIdCollection();
            foreach (var ring in Model.BorderRings())
            {
                var pts = new Point3dCollection();
                for (int i = 0; i < ring.Length; i++)
                {
                    double z = 0;
                    if (settingsType == SurfaceExtractionSettingsType.Model) Model.TryElevation(ring[i].X, ring[i].Y, out z);
                    pts.Add(new Point3d(ring[i].X, ring[i].Y, z));
                }
                var pl = new Polyline3d(Poly3dType.SimplePoly, pts, true) { Layer = Layer };
                ids.Add(CivilDb.AddToModelSpace(Database, pl));
            }
            return ids;
        }

        public override Extents3d GeometricExtents
        {
            get
            {
                var e = Model.Domain.EnvelopeInternal;
                if (e.IsNull) throw new InvalidOperationException("The surface is empty.");
                return new Extents3d(new Point3d(e.MinX, e.MinY, 0), new Point3d(e.MaxX, e.MaxY, 0));
            }
        }

        public override string Describe()
        {
            var e = Model.Domain.EnvelopeInternal;
            return "\"" + Name + "\" facets=" + Model.Facets.Count +
                (e.IsNull ? "" : FormattableString.Invariant($" extents=({e.MinX:0.###},{e.MinY:0.###})-({e.MaxX:0.###},{e.MaxY:0.###})"));
        }
    }

    public class TinSurface : Surface
    {
        internal readonly List<Point3d> Points = new List<Point3d>();
        internal readonly List<Point3d[]> Breaklines = new List<Point3d[]>();

        internal override TinModel BuildModel() => TinModel.Build(Points, Breaklines, BoundariesDefinition.All);

        public override string Describe() => base.Describe() + " points=" + Points.Count;
    }

    public class TinVolumeSurface : Surface
    {
        public ObjectId BaseSurfaceId { get; private set; }
        public ObjectId ComparisonSurfaceId { get; private set; }
        private Surface Base => CivilDb.Peek<Surface>(BaseSurfaceId);
        private Surface Compare => CivilDb.Peek<Surface>(ComparisonSurfaceId);

        internal override int SourceVersion => Version * 1000003 + ((Base?.SourceVersion ?? 0) * 7919 + (Compare?.SourceVersion ?? 0));

        internal override TinModel BuildModel()
        {
            var b = Base; var c = Compare;
            if (b == null || c == null || b.IsErased || c.IsErased) return TinModel.Empty;
            return TinModel.Difference(b.Model, c.Model);
        }

        public static ObjectId Create(string surfaceName, ObjectId baseSurface, ObjectId comparisonSurface)
        {
            var db = baseSurface.Database ?? throw new ArgumentException("The base surface is not in a drawing.");
            if (CivilDb.Peek<Surface>(baseSurface) == null || CivilDb.Peek<Surface>(comparisonSurface) == null)
                throw new ArgumentException("Both ids must be surfaces.");
            var s = new TinVolumeSurface { Name = surfaceName, BaseSurfaceId = baseSurface, ComparisonSurfaceId = comparisonSurface };
            return CivilDb.AddToModelSpace(db, s);
        }

        public SurfaceVolumeInfo GetBoundedVolumes(Point3dCollection polygon) => GetBoundedVolumes(polygon, 0);
    }
}
