// Stand-in for Civil 3D's Corridor (Autodesk.Civil.DatabaseServices): baselines (alignment + profile), regions with a
// station range and frequency, applied assemblies at the region's stations, and the calculated points, links and shapes
// of each applied subassembly, all derived from the Assembly defined in the drawing.
// StationOffsetElevationToBaseline = (station, offset right-positive, elevation relative to the baseline profile).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    public class CorridorCodeCollection : IEnumerable<string>
    {
        private readonly string[] codes;
        internal CorridorCodeCollection(string[] c) { codes = c ?? new string[0]; }
        public IEnumerator<string> GetEnumerator() => ((IEnumerable<string>)codes).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class RoadCollection<T> : IEnumerable<T>
    {
        private readonly List<T> items;
        internal RoadCollection(IEnumerable<T> l) { items = l.ToList(); }
        public int Count => items.Count;
        public T this[int index] => items[index];
        public IEnumerator<T> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class CalculatedPointCollection : RoadCollection<CalculatedPoint> { internal CalculatedPointCollection(IEnumerable<CalculatedPoint> l) : base(l) { } }
    public class CalculatedLinkCollection : RoadCollection<CalculatedLink> { internal CalculatedLinkCollection(IEnumerable<CalculatedLink> l) : base(l) { } }
    public class CalculatedShapeCollection : RoadCollection<CalculatedShape> { internal CalculatedShapeCollection(IEnumerable<CalculatedShape> l) : base(l) { } }
    public class AppliedSubassemblyCollection : RoadCollection<AppliedSubassembly> { internal AppliedSubassemblyCollection(IEnumerable<AppliedSubassembly> l) : base(l) { } }
    public class AppliedAssemblyCollection : RoadCollection<AppliedAssembly> { internal AppliedAssemblyCollection(IEnumerable<AppliedAssembly> l) : base(l) { } }
    public class BaselineRegionCollection : RoadCollection<BaselineRegion> { internal BaselineRegionCollection(IEnumerable<BaselineRegion> l) : base(l) { } }
    public class BaselineCollection : RoadCollection<Baseline> { internal BaselineCollection(IEnumerable<Baseline> l) : base(l) { } }

    public class CalculatedPoint
    {
        internal CalculatedPoint(Point3d soe, string[] codes) { StationOffsetElevationToBaseline = soe; CorridorCodes = new CorridorCodeCollection(codes); }
        public CorridorCodeCollection CorridorCodes { get; }
        public Point3d StationOffsetElevationToBaseline { get; }
    }

    public class CalculatedLink
    {
        internal CalculatedLink(CalculatedPoint a, CalculatedPoint b, string[] codes)
        { CalculatedPoints = new CalculatedPointCollection(new[] { a, b }); CorridorCodes = new CorridorCodeCollection(codes); }
        public CorridorCodeCollection CorridorCodes { get; }
        public CalculatedPointCollection CalculatedPoints { get; }
    }

    public class CalculatedShape
    {
        internal CalculatedShape(IEnumerable<CalculatedLink> links, string[] codes)
        { CalculatedLinks = new CalculatedLinkCollection(links); CorridorCodes = new CorridorCodeCollection(codes); }
        public CorridorCodeCollection CorridorCodes { get; }
        public CalculatedLinkCollection CalculatedLinks { get; }

        // Area of the ring the links make in the offset/elevation plane (links chained end to end).
        public double Area
        {
            get
            {
                var left = CalculatedLinks.ToList();
                if (left.Count == 0) return 0;
                var ring = new List<CalculatedPoint> { left[0].CalculatedPoints[0], left[0].CalculatedPoints[1] };
                left.RemoveAt(0);
                while (left.Count > 0)
                {
                    var end = ring[ring.Count - 1];
                    int i = left.FindIndex(l => l.CalculatedPoints[0] == end || l.CalculatedPoints[1] == end);
                    if (i < 0) { i = 0; ring.Add(left[0].CalculatedPoints[0]); }
                    var l2 = left[i];
                    ring.Add(l2.CalculatedPoints[0] == end ? l2.CalculatedPoints[1] : l2.CalculatedPoints[0]);
                    left.RemoveAt(i);
                }
                double a = 0;
                for (int k = 0; k < ring.Count; k++)
                {
                    Point3d p = ring[k].StationOffsetElevationToBaseline, q = ring[(k + 1) % ring.Count].StationOffsetElevationToBaseline;
                    a += p.Y * q.Z - q.Y * p.Z;
                }
                return Math.Abs(a) / 2;
            }
        }
    }

    public class AppliedSubassembly
    {
        internal AppliedSubassembly(Subassembly sub, double station)
        {
            SubassemblyId = sub.ObjectId;
            sub.Origin(out double o, out double e);
            // Each station gets the same offsets and elevations from the point definitions, only
            // moved by the attachment origin. Civil 3D instead runs the subassembly's own logic at
            // every station, so its points can change with targets, superelevation and parameters.
            var pts = sub.points.Select(p => new CalculatedPoint(new Point3d(station, o + p.Offset, e + p.Elevation), p.Codes)).ToList();
            var lks = sub.links.Select(l => new CalculatedLink(pts[l.From], pts[l.To], l.Codes)).ToList();
            Points = new CalculatedPointCollection(pts);
            Links = new CalculatedLinkCollection(lks);
            Shapes = new CalculatedShapeCollection(sub.shapes.Select(s => new CalculatedShape(s.Links.Select(i => lks[i]), s.Codes)));
        }
        public ObjectId SubassemblyId { get; }
        public CalculatedPointCollection Points { get; }
        public CalculatedLinkCollection Links { get; }
        public CalculatedShapeCollection Shapes { get; }
    }

    public class AppliedAssembly
    {
        private readonly AppliedSubassemblyCollection subs;
        internal AppliedAssembly(Assembly asm, double station)
        {
            AssemblyId = asm.ObjectId;
            subs = new AppliedSubassemblyCollection(asm.Subassemblies.Select(s => new AppliedSubassembly(s, station)));
        }
        public ObjectId AssemblyId { get; }
        public AppliedSubassemblyCollection GetAppliedSubassemblies() => subs;
        public CalculatedPointCollection Points => new CalculatedPointCollection(subs.SelectMany(s => s.Points));
        public CalculatedLinkCollection Links => new CalculatedLinkCollection(subs.SelectMany(s => s.Links));
        public CalculatedShapeCollection Shapes => new CalculatedShapeCollection(subs.SelectMany(s => s.Shapes));
    }

    public class BaselineRegion
    {
        internal Baseline Owner;
        internal double Frequency;
        internal BaselineRegion(Baseline owner, string name, ObjectId assemblyId, double start, double end, double frequency)
        {
            Owner = owner; Name = name; AssemblyId = assemblyId; StartStation = start; EndStation = end; Frequency = frequency;
        }
        public string Name { get; }
        public ObjectId AssemblyId { get; }
        public double StartStation { get; }
        public double EndStation { get; }
        public bool NeedsProcessing { get; internal set; } = true;

        // Region stations: start, every Frequency from the start, end, and the horizontal and vertical geometry
        // points (alignment sub-entity ends, PVIs, vertical curve ends) inside the range.
        public double[] SortedStations()
        {
            var st = new List<double> { StartStation, EndStation };
            // One Frequency serves every kind of geometry here. Civil 3D's applied assembly
            // settings keep separate frequencies along tangents, curves, spirals and profile
            // curves.
            if (Frequency > 0) for (double s = StartStation + Frequency; s < EndStation - 1e-6; s += Frequency) st.Add(s);
            var al = CivilDb.Peek<Alignment>(Owner.AlignmentId);
            if (al != null) foreach (var s in al.Subs) { st.Add(s.StartStation); st.Add(s.EndStation); }
            var pr = CivilDb.Peek<Profile>(Owner.ProfileId);
            if (pr != null)
            {
                foreach (var p in pr.PVIs) st.Add(p.Station);
                foreach (var e in pr.Entities) { st.Add(e.StartStation); st.Add(e.EndStation); }
            }
            var res = new List<double>();
            foreach (var s in st.Where(s => s >= StartStation - 1e-9 && s <= EndStation + 1e-9).OrderBy(s => s))
                if (res.Count == 0 || s - res[res.Count - 1] > 1e-6) res.Add(s);
            return res.ToArray();
        }

        internal AppliedAssembly At(double station) => new AppliedAssembly(CivilDb.Peek<Assembly>(AssemblyId), station);
        public AppliedAssemblyCollection AppliedAssemblies => new AppliedAssemblyCollection(SortedStations().Select(At));
    }

    public class Baseline
    {
        internal readonly List<BaselineRegion> regions = new List<BaselineRegion>();
        internal Baseline(string name, ObjectId alignmentId, ObjectId profileId) { Name = name; AlignmentId = alignmentId; ProfileId = profileId; }
        public string Name { get; }
        public ObjectId AlignmentId { get; }
        public ObjectId ProfileId { get; }
        public bool NeedsProcessing { get; internal set; } = true;
        public BaselineRegionCollection BaselineRegions => new BaselineRegionCollection(regions);
        public double[] SortedStations()
        {
            var res = new List<double>();
            foreach (var s in regions.SelectMany(r => r.SortedStations()).OrderBy(s => s))
                if (res.Count == 0 || s - res[res.Count - 1] > 1e-6) res.Add(s);
            return res.ToArray();
        }
        public AppliedAssembly GetAppliedAssemblyAtStation(double station)
        {
            var r = regions.FirstOrDefault(g => station >= g.StartStation - 1e-6 && station <= g.EndStation + 1e-6);
            if (r == null) throw new ArgumentOutOfRangeException(nameof(station), "No corridor region at station " + station + ".");
            return r.At(station);
        }
    }

    public class Corridor : Entity
    {
        internal readonly List<Baseline> baselines = new List<Baseline>();
        public BaselineCollection Baselines => new BaselineCollection(baselines);
        public override string Describe() => "\"" + Name + "\" " + string.Join("; ", baselines.Select(b =>
            b.Name + " " + (CivilDb.Peek<Alignment>(b.AlignmentId)?.Name) + "/" + (CivilDb.Peek<Profile>(b.ProfileId)?.Name) + " regions " +
            string.Join(", ", b.regions.Select(r => r.Name + " " + Subassembly.Num(r.StartStation) + "-" + Subassembly.Num(r.EndStation)))));
    }

    // CivilDocument.CorridorCollection: the corridors of the drawing as ObjectIds.
    public class CorridorCollection : IEnumerable<ObjectId>
    {
        private readonly List<ObjectId> ids;
        internal CorridorCollection(Database db) { ids = db == null ? new List<ObjectId>() : db.AllObjects.OfType<Corridor>().Select(c => c.ObjectId).ToList(); }
        public IEnumerator<ObjectId> GetEnumerator() => ids.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
