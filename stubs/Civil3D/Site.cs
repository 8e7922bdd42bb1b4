// Stand-in for Civil 3D's sites and parcels (Autodesk.Civil.DatabaseServices.Site, Parcel): the parcel segments of a
// site split the plane into parcels (the faces of the segment arrangement, NetTopologySuite Polygonizer).
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using NetTopologySuite.Geometries;
using NetTopologySuite.Operation.OverlayNG;
using NetTopologySuite.Operation.Polygonize;

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Site : Autodesk.AutoCAD.DatabaseServices.DBObject
    {
        public string Name { get; set; } = "";

        private readonly List<LineString> segments = new List<LineString>();
        private List<Parcel> parcels = new List<Parcel>();
        private bool dirty;

        public ObjectIdCollection GetAlignmentIds() =>
            CivilDb.Ids(CivilDb.All<Alignment>(Database).Where(a => a.SiteId == ObjectId));

        internal void AddSegment(Point3d[] pts)
        {
            var c = pts.Select(p => new Coordinate(p.X, p.Y)).ToArray();
            if (c.Length < 2) return;
            segments.Add(TinModel.GF.CreateLineString(c));
            dirty = true;
        }

        // The parcels: rebuilt (old ones erased, new ones added to the drawing) after the segments changed.
        internal List<Parcel> Parcels
        {
            get
            {
                if (!dirty) return parcels.Where(p => !p.IsErased).ToList();
                dirty = false;
                EraseParcels();
                var pm = new PrecisionModel(1e6);
                var noded = UnaryUnionNG.Union((Geometry)TinModel.GF.CreateMultiLineString(segments.ToArray()), pm);
                var pz = new Polygonizer();
                pz.Add(noded);
                int n = 0;
                foreach (var face in pz.GetPolygons().OfType<Polygon>().Where(f => f.Area > 1e-8))
                {
                    var p = new Parcel { Face = face, Name = "Parcel " + ++n, Layer = "0" };
                    Database.AddDBObject(p);
                    parcels.Add(p);
                }
                return parcels.ToList();
            }
        }

        internal void EraseParcels()
        {
            foreach (var p in parcels.Where(p => !p.IsErased && p.Database != null)) { p.UpgradeOpen(); p.Erase(); }
            parcels = new List<Parcel>();
        }

        public override void Erase(bool erasing)
        {
            base.Erase(erasing);
            if (erasing) EraseParcels();
        }

        public override string Describe() => "\"" + Name + "\" segments=" + segments.Count + " parcels=" + parcels.Count(p => !p.IsErased);
    }

    public class Parcel : Feature
    {
        internal Polygon Face;
        public double Area => Face.Area;

        // Loops of the parcel: the outer one first, then its holes; each as its vertices (not repeated at the end).
        internal List<Point2d[]> Loops()
        {
            var rings = new List<LineString> { Face.ExteriorRing };
            rings.AddRange(Face.InteriorRings);
            return rings.Select(r => r.Coordinates.Take(r.NumPoints - 1).Select(c => new Point2d(c.X, c.Y)).ToArray()).ToList();
        }

        public override Extents3d GeometricExtents
        {
            get
            {
                var e = Face.EnvelopeInternal;
                return new Extents3d(new Point3d(e.MinX, e.MinY, 0), new Point3d(e.MaxX, e.MaxY, 0));
            }
        }

        public override object AcadObject => ObjectId.IsNull ? null : new Autodesk.AECC.Interop.Land.AeccParcel(ObjectId);

        public override string Describe() =>
            "\"" + Name + "\" area=" + Area.ToString("0.###", System.Globalization.CultureInfo.InvariantCulture) +
            " vertices " + string.Join(" ", Loops()[0].Select(p => p.ToString()));
    }
}
