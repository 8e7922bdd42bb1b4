// Stand-in for Civil 3D's Alignment (Autodesk.Civil.DatabaseServices.Alignment), its entity collection and entities.
// Station equations are off: a station is StartingStation plus the distance along the alignment.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>
    /// Keeps an alignment as an ordered list of entities whose sub-entities are laid end to end.
    /// Append gives each sub-entity its start station from the running end station. Station lookups
    /// throw ArgumentOutOfRangeException on an empty alignment or beyond either end, allowing 1e-6.
    /// Point and radius queries use the first sub-entity whose end station reaches the station.
    /// StationOffset keeps, among the sub-entities that can project the point, the one with the
    /// smallest absolute offset. Station strings give the hundreds and a two-decimal remainder, so
    /// 1234.567 gives 12+34.57.
    /// </summary>
    public class AlignmentEntity
    {
        internal readonly List<AlignmentSubEntity> subs;
        internal AlignmentEntity(params AlignmentSubEntity[] s) { subs = s.ToList(); }
        public int SubEntityCount => subs.Count;
        public AlignmentSubEntity this[int index] => subs[index];
    }

    public class AlignmentEntityCollection : IEnumerable<AlignmentEntity>
    {
        private readonly Alignment owner;
        internal AlignmentEntityCollection(Alignment a) { owner = a; }
        public int Count => owner.ents.Count;
        public AlignmentEntity EntityAtStation(double station)
        {
            owner.CheckStation(station);
            return owner.ents.First(e => e.subs.Any(s => station <= s.EndStation + Alignment.Tol)) ;
        }
        public IEnumerator<AlignmentEntity> GetEnumerator() => owner.ents.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Alignment : Feature
    {
        internal const double Tol = 1e-6;
        internal readonly List<AlignmentEntity> ents = new List<AlignmentEntity>();
        public ObjectId SiteId { get; internal set; }
        public bool IsSiteless => SiteId.IsNull;
        public double StartingStation { get; internal set; }
        public double Length => Subs.Sum(s => s.Length);
        public double EndingStation => StartingStation + Length;
        public AlignmentEntityCollection Entities => new AlignmentEntityCollection(this);
        internal IEnumerable<AlignmentSubEntity> Subs => ents.SelectMany(e => e.subs);

        internal void Append(AlignmentEntity e)
        {
            double st = EndingStation;
            foreach (var s in e.subs) { s.StartStation = st; st += s.Length; }
            ents.Add(e);
        }

        internal void CheckStation(double station)
        {
            if (ents.Count == 0 || station < StartingStation - Tol || station > EndingStation + Tol)
                throw new ArgumentOutOfRangeException(nameof(station), "Station " + station + " is outside the alignment.");
        }

        internal AlignmentSubEntity SubAt(double station)
        {
            CheckStation(station);
            return Subs.FirstOrDefault(s => station <= s.EndStation + Tol) ?? Subs.Last();
        }

        public ObjectIdCollection GetProfileIds()
        {
            var ids = new ObjectIdCollection();
            if (Database != null)
                foreach (var p in Database.AllObjects.OfType<Profile>()) if (p.AlignmentId == ObjectId) ids.Add(p.ObjectId);
            return ids;
        }

        public void PointLocation(double station, double offset, ref double easting, ref double northing)
        {
            var s = SubAt(station);
            Point2d p = s.PointAt(Math.Max(0, Math.Min(s.Length, station - s.StartStation)), out double dir);
            easting = p.X + offset * Math.Sin(dir);
            northing = p.Y - offset * Math.Cos(dir);
        }

        public void StationOffset(double easting, double northing, ref double station, ref double offset)
        {
            var p = new Point2d(easting, northing);
            bool found = false;
            double bestSt = 0, bestOff = 0;
            foreach (var s in Subs)
                if (s.TryProject(p, out double d, out double off) && (!found || Math.Abs(off) < Math.Abs(bestOff)))
                {
                    found = true; bestSt = s.StartStation + Math.Max(0, Math.Min(s.Length, d)); bestOff = off;
                }
            if (!found) throw new ArgumentException("The point is not beside the alignment.");
            station = bestSt; offset = bestOff;
        }

        public double GetInstantaneousRadius(double station)
        {
            var s = SubAt(station);
            double k = s.CurvatureAt(station - s.StartStation);
            return k == 0 ? double.PositiveInfinity : 1 / Math.Abs(k);
        }

        public string GetStationStringWithEquations(double station)
        {
            double r = Math.Round(Math.Abs(station), 2, MidpointRounding.AwayFromZero);
            long hundreds = (long)Math.Floor(r / 100 + 1e-9);
            double rest = Math.Max(0, r - hundreds * 100);
            return (station < 0 && r > 0 ? "-" : "") + hundreds.ToString(CultureInfo.InvariantCulture) + "+" + rest.ToString("00.00", CultureInfo.InvariantCulture);
        }

        // Points along the alignment for drawing: arcs and spirals in short chords.
        internal List<Point2d> Vertices(out List<double> bulges)
        {
            var pts = new List<Point2d>(); bulges = new List<double>();
            foreach (var s in Subs)
            {
                if (s is AlignmentSubEntityArc a)
                {
                    pts.Add(a.StartPoint); bulges.Add((a.Clockwise ? -1 : 1) * Math.Tan(a.Delta / 4));
                }
                else
                {
                    int n = s is AlignmentSubEntitySpiral ? 16 : 1;
                    for (int i = 0; i < n; i++) { pts.Add(s.PointAt(s.Length * i / n, out _)); bulges.Add(0); }
                }
            }
            if (ents.Count > 0) { pts.Add(Subs.Last().EndPoint); bulges.Add(0); }
            return pts;
        }

        private Polyline ToPolyline()
        {
            var pts = Vertices(out var bulges);
            var pl = new Polyline { Layer = Layer };
            for (int i = 0; i < pts.Count; i++) pl.AddVertexAt(i, pts[i], bulges[i], 0, 0);
            return pl;
        }

        public override Extents3d GeometricExtents
        {
            get
            {
                var pts = Subs.SelectMany(s => Enumerable.Range(0, 9).Select(i => s.PointAt(s.Length * i / 8, out _))).ToList();
                if (pts.Count == 0) return base.GeometricExtents;
                var e = new Extents3d(new Point3d(pts[0].X, pts[0].Y, 0), new Point3d(pts[0].X, pts[0].Y, 0));
                foreach (var p in pts) e.AddPoint(new Point3d(p.X, p.Y, 0));
                return e;
            }
        }

        public ObjectId GetPolyline() => CivilDb.AddToModelSpace(Database, ToPolyline());

        protected override Curve AsCurve() => ToPolyline();

        public override string Describe() =>
            "\"" + Name + "\" stations " + GetStationStringWithEquations(StartingStation) + " - " + GetStationStringWithEquations(EndingStation)
            + " length " + Length.ToString("0.###", CultureInfo.InvariantCulture) + " elements " + string.Join(" ", Subs.Select(s => s.SubEntityType.ToString().ToLowerInvariant()));
    }
}
