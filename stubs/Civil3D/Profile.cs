// Stand-in for Civil 3D's layout Profile (Autodesk.Civil.DatabaseServices.Profile), its PVIs and its entities:
// tangents and vertical curves (circular, symmetric and asymmetric parabola). Grades are fractions (0.02 = 2 %),
// curve lengths are horizontal, K = length per percent of grade change.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public enum ProfileEntityType { None = 0, Tangent = 1, Circular = 2, ParabolaSymmetric = 3, ParabolaAsymmetric = 4 }

    public abstract class ProfileEntity
    {
        public abstract ProfileEntityType EntityType { get; }
        public double StartStation { get; internal set; }
        public double EndStation { get; internal set; }
        public double StartElevation => ElevationAt(StartStation);
        public double EndElevation => ElevationAt(EndStation);
        public virtual double Length => EndStation - StartStation;
        internal abstract double ElevationAt(double station);
        internal abstract double GradeAt(double station);
    }

    public class ProfileTangent : ProfileEntity
    {
        private readonly double z0;
        internal ProfileTangent(double s0, double z, double s1, double grade) { StartStation = s0; EndStation = s1; z0 = z; Grade = grade; }
        public override ProfileEntityType EntityType => ProfileEntityType.Tangent;
        public double Grade { get; }
        public override double Length => (EndStation - StartStation) * Math.Sqrt(1 + Grade * Grade);
        internal override double ElevationAt(double s) => z0 + Grade * (s - StartStation);
        internal override double GradeAt(double s) => Grade;
    }

    // Common part of the three vertical curve kinds.
    public abstract class ProfileVerticalCurve : ProfileEntity
    {
        internal ProfileVerticalCurve(double gIn, double gOut) { GradeIn = gIn; GradeOut = gOut; }
        public double GradeIn { get; }
        public double GradeOut { get; }
        public double GradeChange => GradeOut - GradeIn;
        public double K => Length / Math.Abs(GradeChange * 100);
        private bool Sag => GradeChange > 0;
        public double HighLowPointStation
        {
            get
            {
                double a = StartStation, b = EndStation;
                if (GradeAt(a) * GradeAt(b) > 0)
                    return (StartElevation < EndElevation) == Sag ? StartStation : EndStation;
                for (int i = 0; i < 200 && b - a > 1e-10; i++)
                {
                    double m = (a + b) / 2;
                    if (GradeAt(a) * GradeAt(m) <= 0) b = m; else a = m;
                }
                return (a + b) / 2;
            }
        }
        public double HighLowPointElevation => ElevationAt(HighLowPointStation);
    }

    public class ProfileCircular : ProfileVerticalCurve
    {
        private readonly double sc, zc, sign;
        internal ProfileCircular(double sPvi, double zPvi, double gIn, double gOut, double length) : base(gIn, gOut)
        {
            double a1 = Math.Atan(gIn), a2 = Math.Atan(gOut), da = Math.Abs(a2 - a1);
            Radius = length / (Math.Tan(da / 2) * (Math.Cos(a1) + Math.Cos(a2)));
            double t = Radius * Math.Tan(da / 2);
            sign = a2 > a1 ? 1 : -1;
            StartStation = sPvi - t * Math.Cos(a1);
            EndStation = sPvi + t * Math.Cos(a2);
            double z0 = zPvi - t * Math.Sin(a1);
            sc = StartStation - sign * Radius * Math.Sin(a1);
            zc = z0 + sign * Radius * Math.Cos(a1);
        }
        public override ProfileEntityType EntityType => ProfileEntityType.Circular;
        public double Radius { get; }
        private double Root(double s) => Math.Sqrt(Math.Max(0, Radius * Radius - (s - sc) * (s - sc)));
        internal override double ElevationAt(double s) => zc - sign * Root(s);
        internal override double GradeAt(double s) => sign * (s - sc) / Root(s);
    }

    public class ProfileParabolaSymmetric : ProfileVerticalCurve
    {
        private readonly double z0;
        internal ProfileParabolaSymmetric(double sPvi, double zPvi, double gIn, double gOut, double length) : base(gIn, gOut)
        {
            StartStation = sPvi - length / 2; EndStation = sPvi + length / 2;
            z0 = zPvi - gIn * length / 2;
        }
        public override ProfileEntityType EntityType => ProfileEntityType.ParabolaSymmetric;
        public double Radius => Length / Math.Abs(GradeChange);
        internal override double ElevationAt(double s) { double x = s - StartStation; return z0 + GradeIn * x + GradeChange * x * x / (2 * Length); }
        internal override double GradeAt(double s) => GradeIn + GradeChange * (s - StartStation) / Length;
    }

    public class ProfileParabolaAsymmetric : ProfileVerticalCurve
    {
        private readonly double sPvi, zPvi, e;
        internal ProfileParabolaAsymmetric(double sPvi, double zPvi, double gIn, double gOut, double l1, double l2) : base(gIn, gOut)
        {
            this.sPvi = sPvi; this.zPvi = zPvi;
            AsymmetricLength1 = l1; AsymmetricLength2 = l2;
            StartStation = sPvi - l1; EndStation = sPvi + l2;
            e = GradeChange * l1 * l2 / (2 * (l1 + l2));
        }
        public override ProfileEntityType EntityType => ProfileEntityType.ParabolaAsymmetric;
        public double AsymmetricLength1 { get; }
        public double AsymmetricLength2 { get; }
        internal override double ElevationAt(double s)
        {
            if (s <= sPvi) { double x = s - StartStation; return zPvi - GradeIn * (sPvi - s) + e * Sq(x / AsymmetricLength1); }
            double t = EndStation - s; return zPvi + GradeOut * (s - sPvi) + e * Sq(t / AsymmetricLength2);
        }
        internal override double GradeAt(double s) => s <= sPvi
            ? GradeIn + 2 * e * (s - StartStation) / Sq(AsymmetricLength1)
            : GradeOut - 2 * e * (EndStation - s) / Sq(AsymmetricLength2);
        private static double Sq(double x) => x * x;
    }

    /// <summary>
    /// This stub gives only Count and enumeration, while the Civil 3D collection can also be
    /// indexed by position.
    /// </summary>
    public class ProfileEntityCollection : IEnumerable<ProfileEntity>
    {
        private readonly List<ProfileEntity> items;
        internal ProfileEntityCollection(List<ProfileEntity> l) { items = l; }
        public int Count => items.Count;
        public IEnumerator<ProfileEntity> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class ProfilePVI
    {
        internal double gIn = double.NaN, gOut = double.NaN;
        internal ProfilePVI(double station, double elevation) { Station = station; Elevation = elevation; }
        public double Station { get; }
        public double Elevation { get; }
        public double GradeIn => double.IsNaN(gIn) ? throw new InvalidOperationException("The first PVI has no grade in.") : gIn;
        public double GradeOut => double.IsNaN(gOut) ? throw new InvalidOperationException("The last PVI has no grade out.") : gOut;
        public ProfileEntityType PVIType => VerticalCurve?.EntityType ?? ProfileEntityType.None;
        public ProfileEntity VerticalCurve { get; internal set; }
        // stand-in: the curve the PVI asks for (0 = none); AsymmetricLength2 > 0 only for an asymmetric parabola
        internal ProfileEntityType CurveType = ProfileEntityType.ParabolaSymmetric;
        internal double CurveLength, CurveLength2;
    }

    /// <summary>
    /// This stub gives only enumeration and GetPVIAt, while the Civil 3D collection also has Count,
    /// an indexer and methods to add and remove PVIs.
    /// </summary>
    public class ProfilePVICollection : IEnumerable<ProfilePVI>
    {
        private readonly List<ProfilePVI> items;
        internal ProfilePVICollection(List<ProfilePVI> l) { items = l; }
        public ProfilePVI GetPVIAt(double station, double elevation)
        {
            if (items.Count == 0) throw new InvalidOperationException("The profile has no PVIs.");
            return items.OrderBy(p => Math.Sqrt((p.Station - station) * (p.Station - station) + (p.Elevation - elevation) * (p.Elevation - elevation))).First();
        }
        public IEnumerator<ProfilePVI> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Profile : Feature
    {
        internal readonly List<ProfilePVI> pvis = new List<ProfilePVI>();
        private List<ProfileEntity> ents;
        public ObjectId AlignmentId { get; internal set; }
        public double StartingStation => pvis.Count == 0 ? 0 : pvis[0].Station;
        public double EndingStation => pvis.Count == 0 ? 0 : pvis[pvis.Count - 1].Station;
        public ProfilePVICollection PVIs { get { Build(); return new ProfilePVICollection(pvis); } }
        public ProfileEntityCollection Entities { get { Build(); return new ProfileEntityCollection(ents); } }

        internal void AddPVI(ProfilePVI p)
        {
            if (pvis.Count > 0 && p.Station <= EndingStation) throw new ArgumentException("PVI stations must increase.");
            pvis.Add(p); ents = null;
        }

        private void Build()
        {
            if (ents != null) return;
            ents = new List<ProfileEntity>();
            int n = pvis.Count;
            for (int i = 0; i < n; i++)
            {
                pvis[i].gIn = i > 0 ? Grade(i - 1, i) : double.NaN;
                pvis[i].gOut = i < n - 1 ? Grade(i, i + 1) : double.NaN;
                pvis[i].VerticalCurve = null;
            }
            double s = StartingStation;
            for (int i = 1; i < n - 1; i++)
            {
                var p = pvis[i];
                if (p.CurveLength <= 0 || p.gIn == p.gOut) continue;
                ProfileVerticalCurve c;
                if (p.CurveType == ProfileEntityType.Circular) c = new ProfileCircular(p.Station, p.Elevation, p.gIn, p.gOut, p.CurveLength);
                else if (p.CurveType == ProfileEntityType.ParabolaAsymmetric) c = new ProfileParabolaAsymmetric(p.Station, p.Elevation, p.gIn, p.gOut, p.CurveLength, p.CurveLength2);
                else c = new ProfileParabolaSymmetric(p.Station, p.Elevation, p.gIn, p.gOut, p.CurveLength);
                if (c.StartStation < s - 1e-9 || c.EndStation > pvis[i + 1].Station + 1e-9)
                    throw new ArgumentException("The vertical curve at station " + p.Station + " overlaps its neighbours.");
                AddTangent(i - 1, s, c.StartStation);
                ents.Add(c); p.VerticalCurve = c; s = c.EndStation;
            }
            if (n > 1) AddTangent(n - 2, s, EndingStation);
        }

        private double Grade(int i, int j) => (pvis[j].Elevation - pvis[i].Elevation) / (pvis[j].Station - pvis[i].Station);

        private void AddTangent(int i, double s0, double s1)
        {
            if (s1 - s0 <= 1e-9) return;
            double g = Grade(i, i + 1);
            ents.Add(new ProfileTangent(s0, pvis[i].Elevation + g * (s0 - pvis[i].Station), s1, g));
        }

        private ProfileEntity At(double station)
        {
            Build();
            if (ents.Count == 0 || station < StartingStation - 1e-6 || station > EndingStation + 1e-6)
                throw new ArgumentOutOfRangeException(nameof(station), "Station " + station + " is outside the profile.");
            return ents.FirstOrDefault(e => station <= e.EndStation + 1e-9) ?? ents.Last();
        }

        public double ElevationAt(double station) => At(station).ElevationAt(station);
        public double GradeAt(double station) => At(station).GradeAt(station);

        public override string Describe() =>
            "\"" + Name + "\" PVIs " + string.Join(" ", pvis.Select(p => p.Station.ToString("0.###", CultureInfo.InvariantCulture) + "/" + p.Elevation.ToString("0.###", CultureInfo.InvariantCulture)
                + (p.CurveLength > 0 ? "/" + p.CurveLength.ToString("0.###", CultureInfo.InvariantCulture) : "")));
    }
}
