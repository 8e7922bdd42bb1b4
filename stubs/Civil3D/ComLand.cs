// Stand-in for Civil 3D's COM land interop (Autodesk.AECC.Interop.Land): COM wrappers of the drawing's surfaces,
// surface styles, sites, parcels and feature lines. Each wrapper works on the managed object it wraps (by ObjectId).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using AcEntity = Autodesk.AutoCAD.DatabaseServices.Entity;

namespace Autodesk.AECC.Interop.Land
{
    public enum AeccDisplayOrientation { aeccDisplayOrientationPlan = 0 }
    public enum AeccSurfaceFilterType { aeccSFMajorContours = 0, aeccSFMinorContours = 1 }
    public enum AeccDisplay3dType { aeccFlattenElevations = 1 }
    public enum AeccBoundaryType { aeccBoundaryOuter = 0 }
    public enum AeccLandFeatureLinePointType { aeccLandFeatureLinePointAll = 3, aeccFullPoints = 3 }

    internal static class Com
    {
        // The managed object behind a COM argument (an AutoCAD COM wrapper or a managed object).
        internal static DBObject Managed(object o) =>
            o is DBObject d ? d : o is AcadObject a ? CivilDb.Peek<DBObject>(a.Id) : throw new ArgumentException("Not a drawing object.");

        internal static AcadObject AddPolyline(Database db, NetTopologySuite.Geometries.Coordinate[] c, bool closed, double elevation, string layer)
        {
            var pl = new Polyline { Elevation = elevation, Layer = layer };
            int n = closed && c.Length > 1 && c[0].Equals2D(c[c.Length - 1]) ? c.Length - 1 : c.Length;
            for (int i = 0; i < n; i++) pl.AddVertexAt(i, new Point2d(c[i].X, c[i].Y), 0, 0, 0);
            pl.Closed = closed;
            CivilDb.AddToModelSpace(db, pl);
            return (AcadObject)pl.AcadObject;
        }
    }

    public class AeccDisplayStyle
    {
        public bool Visible { get; set; } = true;
    }

    public class AeccSurfaceBoundaryStyle
    {
        public bool DisplayExteriorBoundaries { get; set; } = true;
        public bool DisplayInteriorBoundaries { get; set; } = true;
        public AeccDisplay3dType Display3dType { get; set; }
        public AeccDisplayStyle DisplayStylePlan { get; } = new AeccDisplayStyle();
    }

    public class AeccSurfaceContourStyle
    {
        public AeccDisplay3dType Display3dType { get; set; }
        public double MinorContourInterval { get; set; } = 1;
        public double MajorContourInterval { get; set; } = 5;
        public double BaseElevationInterval { get; set; }
        public AeccDisplayStyle MajorContourDisplayStylePlan { get; } = new AeccDisplayStyle();
        public AeccDisplayStyle MinorContourDisplayStylePlan { get; } = new AeccDisplayStyle();
    }

    public class AeccSurfaceStyle : AcadObject
    {
        protected internal AeccSurfaceStyle(ObjectId id) : base(id) { }
        private SurfaceStyle S => CivilDb.Peek<SurfaceStyle>(Id);
        public string Name => S.Name;
        public AeccSurfaceBoundaryStyle BoundaryStyle => S.Boundary;
        public AeccSurfaceContourStyle ContourStyle => S.Contour;
    }

    public class AeccSurfaceStyles
    {
        private readonly Database db;
        internal AeccSurfaceStyles(Database db) { this.db = db; }
        private List<SurfaceStyle> All => SurfaceStyle.All(db);
        public int Count => All.Count;
        public AeccSurfaceStyle this[object index] =>
            new AeccSurfaceStyle((index is string n ? All.First(s => s.Name == n) : All[Convert.ToInt32(index)]).ObjectId);
        public AeccSurfaceStyle Add(string name)
        {
            if (All.Any(s => s.Name == name)) throw new ArgumentException("A style named \"" + name + "\" exists.");
            return new AeccSurfaceStyle(db.AddDBObject(new SurfaceStyle { Name = name }));
        }
    }

    public class AeccTinCreationData
    {
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public string BaseLayer { get; set; } = "0";
        public string Layer { get; set; } = "0";
        public string Style { get; set; } = "";
    }

    public class AeccTinVolumeCreationData : AeccTinCreationData
    {
        public AeccSurface BaseSurface { get; set; }
        public AeccSurface ComparisonSurface { get; set; }
    }

    public class AeccSurface : AcadEntity
    {
        protected internal AeccSurface(ObjectId id) : base(id) { }
        internal Surface S => CivilDb.Peek<Surface>(Id);

        internal static AeccSurface Of(Surface s) =>
            s is TinVolumeSurface ? new AeccTinVolumeSurface(s.ObjectId) : s is TinSurface ? new AeccTinSurface(s.ObjectId) : new AeccSurface(s.ObjectId);

        public string Name => S.Name;
        public string StyleName => S.StyleName;
        public AeccSurfaceStyle Style
        {
            get { var st = SurfaceStyle.Find(Id.Database, S.StyleName); return st == null ? null : new AeccSurfaceStyle(st.ObjectId); }
            set => Modify<Surface>(x => x.StyleName = value.Name);
        }
        public void Update() { var m = S.Model; }
        public double FindElevationAtXY(double x, double y) => S.FindElevationAtXY(x, y);

        // The surface's outline as closed polylines in model space; returns an array of their COM objects.
        public object ExtractBorder(AeccDisplayOrientation displayOrientation) =>
            S.Model.BorderRings().Select(r => Com.AddPolyline(Id.Database, r, true, 0, S.Layer)).ToArray();

        // Contours at the style's levels (major or minor intervals from the base elevation) within [low, high].
        public object ExtractContour(AeccDisplayOrientation displayOrientation, AeccSurfaceFilterType filterType, double minElevation, double maxElevation)
        {
            var cs = SurfaceStyle.Find(Id.Database, S.StyleName)?.Contour ?? new AeccSurfaceContourStyle();
            double major = cs.MajorContourInterval, minor = cs.MinorContourInterval, b = cs.BaseElevationInterval;
            double step = filterType == AeccSurfaceFilterType.aeccSFMajorContours ? major : minor;
            var res = new List<AcadObject>();
            if (step <= 0) return res.ToArray();
            for (double k = Math.Ceiling((minElevation - b) / step - 1e-9); b + k * step <= maxElevation + 1e-9; k++)
            {
                double level = b + k * step;
                bool isMajor = major > 0 && Math.Abs(Math.IEEERemainder(level - b, major)) < 1e-9;
                if (filterType == AeccSurfaceFilterType.aeccSFMinorContours && isMajor) continue;
                foreach (var line in S.Model.Contours(level))
                    res.Add(Com.AddPolyline(Id.Database, line, line.Length > 3 && line[0].Equals2D(line[line.Length - 1]), level, S.Layer));
            }
            return res.ToArray();
        }
    }

    public class AeccTinVolumeSurface : AeccSurface
    {
        protected internal AeccTinVolumeSurface(ObjectId id) : base(id) { }
    }

    public class AeccTinSurface : AeccSurface
    {
        protected internal AeccTinSurface(ObjectId id) : base(id) { }
        public AeccSurfaceBreaklines Breaklines => new AeccSurfaceBreaklines(this);
        public AeccSurfaceBoundaries Boundaries => new AeccSurfaceBoundaries(this);
        internal void Change(Action<TinSurface> a) => Modify<TinSurface>(s => { a(s); s.Changed(); });
    }

    public class AeccSurfaceBreaklines
    {
        private readonly AeccTinSurface owner;
        internal AeccSurfaceBreaklines(AeccTinSurface s) { owner = s; }
        /// <summary>
        /// The description argument is not stored anywhere in this stub, unlike Civil 3D, which
        /// keeps it as the added breakline's description.
        /// </summary>
        public void AddStandardBreakline(object entities, string description, double midOrdinateDistance)
        {
            var lines = ((IEnumerable)entities).Cast<object>()
                .SelectMany(e => CurveGeometry.Vertices(Com.Managed(e) as AcEntity, midOrdinateDistance)).ToList();
            owner.Change(s => s.Breaklines.AddRange(lines));
        }
    }

    public class AeccSurfaceBoundaries
    {
        private readonly AeccTinSurface owner;
        internal AeccSurfaceBoundaries(AeccTinSurface s) { owner = s; }
        /// <summary>
        /// The name argument is ignored in this stub, unlike Civil 3D, which gives the added
        /// surface boundary that name.
        /// </summary>
        public void Add(object entity, string name, AeccBoundaryType type, bool nonDestructive, double midOrdinateDistance)
        {
            var id = Com.Managed(entity).ObjectId;
            owner.Change(s => s.BoundariesDefinition.AddBoundaries(new ObjectIdCollection(new[] { id }), midOrdinateDistance,
                (Autodesk.Civil.SurfaceBoundaryType)(int)type, nonDestructive));
        }
    }

    public class AeccSurfaces
    {
        private readonly Database db;
        internal AeccSurfaces(Database db) { this.db = db; }
        private List<Surface> All => CivilDb.All<Surface>(db).ToList();
        public int Count => All.Count;
        public AeccSurface this[object index] => AeccSurface.Of(index is string n ? All.First(s => s.Name == n) : All[Convert.ToInt32(index)]);

        public AeccTinSurface AddTinSurface(AeccTinCreationData data) =>
            new AeccTinSurface(CivilDb.AddToModelSpace(db, new TinSurface { Name = data.Name, Description = data.Description, Layer = data.Layer, StyleName = data.Style }));

        public AeccTinVolumeSurface AddTinVolumeSurface(AeccTinVolumeCreationData data)
        {
            if (data.BaseSurface == null || data.ComparisonSurface == null) throw new ArgumentException("Base and comparison surfaces are required.");
            var id = TinVolumeSurface.Create(data.Name, data.BaseSurface.Id, data.ComparisonSurface.Id);
            var s = CivilDb.Peek<TinVolumeSurface>(id);
            s.Description = data.Description; s.Layer = data.Layer; s.StyleName = data.Style;
            return new AeccTinVolumeSurface(id);
        }
    }

    public class AeccParcelSegmentElement
    {
        internal AeccParcelSegmentElement(Point2d a) { StartX = a.X; StartY = a.Y; }
        public double StartX { get; }
        public double StartY { get; }
    }

    public class AeccParcelLoop
    {
        private readonly Point2d[] v;
        internal AeccParcelLoop(Point2d[] vertices) { v = vertices; }
        public int Count => v.Length;
        public AeccParcelSegmentElement this[int index] => new AeccParcelSegmentElement(v[index]);
    }

    public class AeccParcelLoops
    {
        private readonly List<Point2d[]> loops;
        internal AeccParcelLoops(List<Point2d[]> l) { loops = l; }
        public int Count => loops.Count;
        public AeccParcelLoop this[int index] => new AeccParcelLoop(loops[index]);
    }

    public class AeccParcel : AcadEntity
    {
        protected internal AeccParcel(ObjectId id) : base(id) { }
        private Parcel P => CivilDb.Peek<Parcel>(Id);
        public AeccParcelLoops ParcelLoops => new AeccParcelLoops(P.Loops());
    }

    public class AeccParcels : IEnumerable
    {
        private readonly Site site;
        internal AeccParcels(Site s) { site = s; }
        public int Count => site.Parcels.Count;
        public IEnumerator GetEnumerator() => site.Parcels.Select(p => new AeccParcel(p.ObjectId)).ToList().GetEnumerator();
    }

    public class AeccParcelSegments
    {
        private readonly AeccSite owner;
        internal AeccParcelSegments(AeccSite s) { owner = s; }
        // Adds the entity's geometry as parcel segments of the site (the entity itself stays as it is).
        public void AddFromEntity(object entity, bool addAsSegment)
        {
            var lines = CurveGeometry.Vertices(Com.Managed(entity) as AcEntity).ToList();
            if (lines.Count == 0) throw new ArgumentException("The entity is not a curve.");
            foreach (var l in lines) owner.S.AddSegment(l);
        }
    }

    public class AeccSite : AcadObject
    {
        protected internal AeccSite(ObjectId id) : base(id) { }
        internal Site S => CivilDb.Peek<Site>(Id);
        public string Name => S.Name;
        public AeccParcelSegments ParcelSegments => new AeccParcelSegments(this);
        public AeccParcels Parcels => new AeccParcels(S);
    }

    public class AeccSites : IEnumerable
    {
        private readonly Database db;
        internal AeccSites(Database db) { this.db = db; }
        private List<Site> All => CivilDb.All<Site>(db).ToList();
        public IEnumerator GetEnumerator() => All.Select(s => new AeccSite(s.ObjectId)).ToList().GetEnumerator();
        public AeccSite Add(string name)
        {
            if (All.Any(s => s.Name == name)) throw new ArgumentException("A site named \"" + name + "\" exists.");
            return new AeccSite(db.AddDBObject(new Site { Name = name }));
        }
        public void Remove(AeccSite site) => site.Delete();
    }

    public class AeccLandFeatureLine : AcadEntity
    {
        protected internal AeccLandFeatureLine(ObjectId id) : base(id) { }
        private FeatureLine F => CivilDb.Peek<FeatureLine>(Id);
        public double Length3D => F.Length3D;
        // Flat x,y,z array of the points.
        public double[] GetPoints(AeccLandFeatureLinePointType type) => F.Points.SelectMany(p => new[] { p.X, p.Y, p.Z }).ToArray();
    }
}
