// Stand-in for AutoCAD's entity base classes (Autodesk.AutoCAD.DatabaseServices.Entity, Extents3d).
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct Extents3d
    {
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        public Point3d MinPoint { get; private set; }
        public Point3d MaxPoint { get; private set; }
        public void AddPoint(Point3d p)
        {
            MinPoint = new Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z));
            MaxPoint = new Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z));
        }
        internal static Extents3d Of(IEnumerable<Point3d> pts)
        {
            var l = pts.ToList();
            if (l.Count == 0) throw Err.Fail(Runtime.ErrorStatus.InvalidInput);
            var e = new Extents3d(l[0], l[0]);
            foreach (var p in l) e.AddPoint(p);
            return e;
        }
        public override string ToString() => "(" + MinPoint + "," + MaxPoint + ")";
    }

    public enum LineWeight { ByLayer = -1 }

    public abstract partial class Entity : DBObject
    {
        private string layer = "0";
        public string Layer { get => layer; set => layer = value; }
        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        public int ColorIndex { get => Color.ColorIndex; set => Color = Color.FromColorIndex(value == 256 ? ColorMethod.ByLayer : value == 0 ? ColorMethod.ByBlock : ColorMethod.ByAci, (short)value); }
        public string Linetype { get; set; } = "ByLayer";
        public double LinetypeScale { get; set; } = 1;
        public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;
        /// <summary>
        /// The body is empty here. The library's SetDatabaseDefaults copies the database's current
        /// layer, color, linetype and similar settings onto the entity, so entities here keep the
        /// defaults declared above.
        /// </summary>
        public void SetDatabaseDefaults() { }
        internal virtual IEnumerable<Point3d> ExtentPoints() => Enumerable.Empty<Point3d>();
        public virtual Extents3d GeometricExtents => Extents3d.Of(ExtentPoints());
        public virtual void TransformBy(Matrix3d m) => throw Err.Fail(Runtime.ErrorStatus.NotApplicable);
        internal string Props() => " layer " + layer + " color " + Color;
    }
}
