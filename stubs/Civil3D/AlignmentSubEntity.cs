// Stand-in for Civil 3D's alignment sub-entities (AlignmentSubEntity and its line, arc and spiral kinds).
// Directions are angles in radians counter-clockwise from +X in [0, 2pi); Delta and spiral angles are unsigned;
// offsets are positive to the right of the alignment.
using System;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil.DatabaseServices
{
    /// <summary>
    /// Each sub-entity is defined by a function of distance from its start that gives a point and a
    /// direction, and every derived property and the drawing code go through it. Lines and arcs
    /// evaluate this function in closed form. The spiral integrates its heading, which is quadratic
    /// in distance, by Simpson's rule over 64 intervals, so its points are approximate. Default
    /// projection samples 65 points, narrows around the nearest by ternary search and refines with
    /// up to four Newton steps. It accepts a foot only if its along-track residue is at most 1e-6
    /// times the larger of 1 and the offset. An arc whose end coincides with its start is taken as
    /// a full circle. Spiral tangent values are measured from the flatter end.
    /// </summary>
    public enum AlignmentSubEntityType { Line = 0, Arc = 1, Spiral = 2 }

    public enum SpiralCurveType { InCurve = 0, OutCurve = 1 }

    public abstract class AlignmentSubEntity
    {
        public abstract AlignmentSubEntityType SubEntityType { get; }
        public double StartStation { get; internal set; }
        public double EndStation => StartStation + Length;
        public abstract double Length { get; }
        public Point2d StartPoint => PointAt(0, out _);
        public Point2d EndPoint => PointAt(Length, out _);

        // Point at distance s from the start and the direction of travel there.
        internal abstract Point2d PointAt(double s, out double dir);
        // Signed curvature at s: positive turning left (counter-clockwise).
        internal abstract double CurvatureAt(double s);

        internal static double Norm(double a)
        {
            a %= 2 * Math.PI;
            return a < 0 ? a + 2 * Math.PI : a;
        }

        internal static Vector2d Dir(double a) => new Vector2d(Math.Cos(a), Math.Sin(a));

        // Foot of the perpendicular from p: distance along (s) and signed offset (right positive).
        // False when no perpendicular foot lies on this sub-entity.
        internal virtual bool TryProject(Point2d p, out double s, out double offset)
        {
            int n = 64;
            double L = Length, best = double.MaxValue; int bi = 0;
            for (int i = 0; i <= n; i++)
            {
                double d = PointAt(L * i / n, out _).GetDistanceTo(p);
                if (d < best) { best = d; bi = i; }
            }
            double a = L * Math.Max(0, bi - 1) / n, b = L * Math.Min(n, bi + 1) / n;
            for (int k = 0; k < 100 && b - a > 1e-12; k++)
            {
                double m1 = a + (b - a) / 3, m2 = b - (b - a) / 3;
                if (PointAt(m1, out _).GetDistanceTo(p) < PointAt(m2, out _).GetDistanceTo(p)) b = m2; else a = m1;
            }
            s = (a + b) / 2;
            for (int k = 0; k < 4; k++)
            {
                Point2d f = PointAt(s, out double dir);
                Vector2d u = Dir(dir), v = p - f;
                double left = u.X * v.Y - u.Y * v.X, den = 1 - CurvatureAt(s) * left;
                if (Math.Abs(den) < 1e-6) break;
                s = Math.Max(0, Math.Min(L, s + (u.X * v.X + u.Y * v.Y) / den));
            }
            return Finish(p, s, out offset);
        }

        protected bool Finish(Point2d p, double s, out double offset)
        {
            Point2d f = PointAt(s, out double dir);
            Vector2d u = Dir(dir), v = p - f;
            offset = -(u.X * v.Y - u.Y * v.X);
            double along = u.X * v.X + u.Y * v.Y;
            return Math.Abs(along) <= 1e-6 * Math.Max(1.0, Math.Abs(offset)) && s >= -1e-9 && s <= Length + 1e-9;
        }
    }

    public class AlignmentSubEntityLine : AlignmentSubEntity
    {
        private readonly Point2d a, b;
        internal AlignmentSubEntityLine(Point2d start, Point2d end) { a = start; b = end; }
        public override AlignmentSubEntityType SubEntityType => AlignmentSubEntityType.Line;
        public override double Length => a.GetDistanceTo(b);
        public double Direction => Norm(Math.Atan2(b.Y - a.Y, b.X - a.X));
        internal override Point2d PointAt(double s, out double dir)
        {
            dir = Direction;
            return a + Dir(dir) * s;
        }
        internal override double CurvatureAt(double s) => 0;
        internal override bool TryProject(Point2d p, out double s, out double offset)
        {
            Vector2d u = Dir(Direction), v = p - a;
            s = u.X * v.X + u.Y * v.Y;
            offset = -(u.X * v.Y - u.Y * v.X);
            return s >= -1e-9 && s <= Length + 1e-9;
        }
    }

    public class AlignmentSubEntityArc : AlignmentSubEntity
    {
        private readonly double a0;
        internal AlignmentSubEntityArc(Point2d start, Point2d end, Point2d center, bool clockwise)
        {
            CenterPoint = center; Clockwise = clockwise;
            Radius = center.GetDistanceTo(start);
            a0 = Math.Atan2(start.Y - center.Y, start.X - center.X);
            double a1 = Math.Atan2(end.Y - center.Y, end.X - center.X);
            double sweep = Norm(clockwise ? a0 - a1 : a1 - a0);
            if (sweep < 1e-12) sweep = 2 * Math.PI;
            Delta = sweep;
        }
        public override AlignmentSubEntityType SubEntityType => AlignmentSubEntityType.Arc;
        public Point2d CenterPoint { get; }
        public bool Clockwise { get; }
        public double Radius { get; }
        public double Delta { get; }
        public override double Length => Radius * Delta;
        public double StartDirection => Norm(a0 + (Clockwise ? -Math.PI / 2 : Math.PI / 2));
        public double EndDirection { get { PointAt(Length, out double d); return d; } }
        public double ChordLength => 2 * Radius * Math.Sin(Delta / 2);
        public double ChordDirection => Norm(Math.Atan2(EndPoint.Y - StartPoint.Y, EndPoint.X - StartPoint.X));
        public double MidOrdinate => Radius * (1 - Math.Cos(Delta / 2));
        public double ExternalTangent => Radius * Math.Tan(Delta / 2);
        public double ExternalSecant => Radius * (1 / Math.Cos(Delta / 2) - 1);
        public double DeflectedAngle => Delta;
        public double PIStation => StartStation + ExternalTangent;
        public Point2d PIPoint => StartPoint + Dir(StartDirection) * ExternalTangent;
        internal override Point2d PointAt(double s, out double dir)
        {
            double phi = a0 + (Clockwise ? -1 : 1) * s / Radius;
            dir = Norm(phi + (Clockwise ? -Math.PI / 2 : Math.PI / 2));
            return new Point2d(CenterPoint.X + Radius * Math.Cos(phi), CenterPoint.Y + Radius * Math.Sin(phi));
        }
        internal override double CurvatureAt(double s) => (Clockwise ? -1 : 1) / Radius;
        internal override bool TryProject(Point2d p, out double s, out double offset)
        {
            double phi = Math.Atan2(p.Y - CenterPoint.Y, p.X - CenterPoint.X);
            double sw = Norm(Clockwise ? a0 - phi : phi - a0);
            if (sw > Delta + 1e-9 && 2 * Math.PI - sw < 1e-9) sw = 0;
            s = sw * Radius;
            double r = CenterPoint.GetDistanceTo(p);
            offset = Clockwise ? Radius - r : r - Radius;
            return sw <= Delta + 1e-9;
        }
    }

    // Clothoid: curvature changes linearly from 1/RadiusIn to 1/RadiusOut over Length.
    public class AlignmentSubEntitySpiral : AlignmentSubEntity
    {
        private readonly Point2d p0;
        private readonly double th0, k0, k1, len, sg;
        internal AlignmentSubEntitySpiral(Point2d start, double startDirection, double length, double radiusIn, double radiusOut, bool clockwise)
        {
            p0 = start; th0 = startDirection; len = length; sg = clockwise ? -1 : 1;
            k0 = Curv(radiusIn); k1 = Curv(radiusOut);
        }
        private static double Curv(double r) => (r == 0 || double.IsInfinity(r)) ? 0 : 1 / Math.Abs(r);
        public override AlignmentSubEntityType SubEntityType => AlignmentSubEntityType.Spiral;
        public override double Length => len;
        public bool Clockwise => sg < 0;
        public double RadiusIn => k0 == 0 ? double.PositiveInfinity : 1 / k0;
        public double RadiusOut => k1 == 0 ? double.PositiveInfinity : 1 / k1;
        public SpiralCurveType CurveType => k0 <= k1 ? SpiralCurveType.InCurve : SpiralCurveType.OutCurve;
        public bool Compound => k0 != 0 && k1 != 0;
        public double A => Math.Sqrt(len / Math.Abs(k1 - k0));
        public double Delta => (k0 + k1) * len / 2;
        public double StartDirection => Norm(th0);
        public double EndDirection { get { PointAt(len, out double d); return d; } }

        private double Heading(double s) => th0 + sg * (k0 * s + (k1 - k0) * s * s / (2 * len));

        internal override Point2d PointAt(double s, out double dir)
        {
            int n = 64;
            double h = s / n, x = 0, y = 0;
            for (int i = 0; i <= n; i++)
            {
                double w = (i == 0 || i == n) ? 1 : (i % 2 == 1 ? 4 : 2);
                double t = Heading(h * i);
                x += w * Math.Cos(t); y += w * Math.Sin(t);
            }
            dir = Norm(Heading(s));
            return new Point2d(p0.X + x * h / 3, p0.Y + y * h / 3);
        }
        internal override double CurvatureAt(double s) => sg * (k0 + (k1 - k0) * s / len);

        // Frame at the flatter end T (x into the spiral, y to the concave side), curved end C.
        private bool In => CurveType == SpiralCurveType.InCurve;
        private Point2d TEnd => In ? StartPoint : EndPoint;
        private Point2d CEnd => In ? EndPoint : StartPoint;
        private Vector2d TDir => In ? Dir(StartDirection) : Dir(EndDirection + Math.PI);
        private double Rc => 1 / Math.Max(k0, k1);
        public double TotalX { get { Vector2d v = CEnd - TEnd, u = TDir; return u.X * v.X + u.Y * v.Y; } }
        public double TotalY { get { Vector2d v = CEnd - TEnd, u = TDir; return Math.Abs(u.X * v.Y - u.Y * v.X); } }
        public double P => TotalY - Rc * (1 - Math.Cos(Delta));
        public double K => TotalX - Rc * Math.Sin(Delta);
        public double LongTangent => TotalX - TotalY / Math.Tan(Delta);
        public double ShortTangent => TotalY / Math.Sin(Delta);
        public double SPIAngle => Delta;
        public Point2d SPIPoint => TEnd + TDir * LongTangent;
        public double SPIStation => In ? StartStation + LongTangent : EndStation - LongTangent;
        public Point2d RadialPoint
        {
            get
            {
                PointAt(In ? len : 0, out double d);
                Vector2d left = new Vector2d(-Math.Sin(d), Math.Cos(d));
                return CEnd + left * (sg * Rc);
            }
        }
    }
}
