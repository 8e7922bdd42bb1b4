// Stand-in for AutoCAD's point, text, block and hatch entities (Autodesk.AutoCAD.DatabaseServices).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using static Autodesk.AutoCAD.Geometry.Fmt;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum AttachmentPoint
    {
        TopLeft = 1, TopCenter = 2, TopRight = 3, MiddleLeft = 4, MiddleCenter = 5, MiddleRight = 6,
        BottomLeft = 7, BottomCenter = 8, BottomRight = 9, BaseLeft = 10, BaseCenter = 11, BaseRight = 12,
        BaseAlign = 13, BottomAlign = 14, MiddleAlign = 15, TopAlign = 16, BaseFit = 17, BottomFit = 18,
        MiddleFit = 19, TopFit = 20, BaseMid = 21, BottomMid = 22, MiddleMid = 23, TopMid = 24
    }
    public enum BlockScaling { Uniform = 1 }
    public enum UnitsValue { Meters = 6 }

    public struct Scale3d
    {
        public Scale3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public override string ToString() => "(" + D(X) + "," + D(Y) + "," + D(Z) + ")";
    }

    public abstract partial class Entity
    {
        public virtual void Explode(DBObjectCollection entitySet) => throw Err.Fail(Runtime.ErrorStatus.NotApplicable);
        // rotation angle a transform adds to a direction in the XY plane
        internal static double TurnOf(Matrix3d m) { var x = m.Apply(Vector3d.XAxis); return Math.Atan2(x.Y, x.X); }
    }

    public class DBPoint : Entity
    {
        public DBPoint() { }
        public DBPoint(Point3d position) { Position = position; }
        public Point3d Position { get; set; }
        public override void TransformBy(Matrix3d m) => Position = m.Apply(Position);
        internal override IEnumerable<Point3d> ExtentPoints() { yield return Position; }
        public override string Describe() => "at " + Position + Props();
    }

    public class DBText : Entity
    {
        public Point3d Position { get; set; }
        public Point3d AlignmentPoint { get; set; }
        public double Height { get; set; } = 2.5;
        public double Rotation { get; set; }
        public double Oblique { get; set; }
        public double WidthFactor { get; set; } = 1;
        public string TextString { get; set; } = "";
        public ObjectId TextStyleId { get; set; }
        public AttachmentPoint Justify { get; set; } = AttachmentPoint.BaseLeft;
        public void AdjustAlignment(Database db) { if (Justify != AttachmentPoint.BaseLeft) Position = AlignmentPoint; }
        public override void TransformBy(Matrix3d m)
        {
            Position = m.Apply(Position); AlignmentPoint = m.Apply(AlignmentPoint);
            Rotation += TurnOf(m); Height *= m.Scale;
        }
        // the text's box: width estimated from the character count
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            double w = Math.Max(1, TextString.Length) * Height * 0.8 * WidthFactor, h = Height;
            var u = new Vector3d(Math.Cos(Rotation), Math.Sin(Rotation), 0); var v = new Vector3d(-u.Y, u.X, 0);
            int j = (int)Justify;
            double fx = j >= 1 && j <= 12 ? ((j - 1) % 3) / 2.0 : 0, fy = j >= 1 && j <= 9 ? 1 - ((j - 1) / 3) / 2.0 : 0;
            var p0 = (Justify == AttachmentPoint.BaseLeft ? Position : AlignmentPoint) - u * (w * fx) - v * (h * fy);
            return new[] { p0, p0 + u * w, p0 + u * w + v * h, p0 + v * h };
        }
        public override string Describe() => "\"" + TextString + "\" at " + Position + " height " + D(Height) + " rotation " + D(Rotation) + Props();
    }

    public class AttributeDefinition : DBText
    {
        public string Tag { get; set; } = "";
        public string Prompt { get; set; } = "";
        public bool Verifiable { get; set; }
        public bool Constant { get; set; }
        public bool LockPositionInBlock { get; set; }
        public override string Describe() => "tag " + Tag + " " + base.Describe();
    }

    public class AttributeReference : DBText
    {
        public string Tag { get; set; } = "";
        public void SetAttributeFromBlock(AttributeDefinition def, Matrix3d blockTransform)
        {
            Tag = def.Tag; TextString = def.TextString; Height = def.Height; Rotation = def.Rotation; Oblique = def.Oblique;
            WidthFactor = def.WidthFactor; TextStyleId = def.TextStyleId; Justify = def.Justify; Layer = def.Layer;
            Position = def.Position; AlignmentPoint = def.AlignmentPoint;
            TransformBy(blockTransform);
        }
        public override string Describe() => "tag " + Tag + " " + base.Describe();
    }

    public class AttributeCollection : IEnumerable<ObjectId>
    {
        private readonly BlockReference owner;
        internal readonly List<AttributeReference> items = new List<AttributeReference>();
        internal AttributeCollection(BlockReference owner) { this.owner = owner; }
        public ObjectId AppendAttribute(AttributeReference attribute)
        {
            items.Add(attribute);
            attribute.OwnerId = owner.ObjectId;
            return owner.Database == null ? ObjectId.Null : owner.Database.AddDBObject(attribute);
        }
        public IEnumerator<ObjectId> GetEnumerator() => items.Where(a => !a.IsErased).Select(a => a.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockReference : Entity
    {
        public BlockReference(Point3d position, ObjectId blockTableRecord)
        {
            Position = position; BlockTableRecord = blockTableRecord; AttributeCollection = new AttributeCollection(this);
        }
        public Point3d Position { get; set; }
        public double Rotation { get; set; }
        public Scale3d ScaleFactors { get; set; } = new Scale3d(1, 1, 1);
        public ObjectId BlockTableRecord { get; }
        public string Name => (BlockTableRecord.Target as BlockTableRecord)?.Name ?? "";
        public AttributeCollection AttributeCollection { get; }
        internal override IEnumerable<DBObject> SubObjects => AttributeCollection.items;
        public Matrix3d BlockTransform
        {
            get
            {
                var origin = (BlockTableRecord.Target as BlockTableRecord)?.Origin ?? Point3d.Origin;
                return Matrix3d.Displacement(Position - Point3d.Origin) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin)
                    * Matrix3d.Scaling(ScaleFactors.X, Point3d.Origin) * Matrix3d.Displacement(Point3d.Origin - origin);
            }
        }
        public override void TransformBy(Matrix3d m)
        {
            Position = m.Apply(Position); Rotation += TurnOf(m);
            foreach (var a in AttributeCollection.items) a.TransformBy(m);
        }
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            var btr = BlockTableRecord.Target as BlockTableRecord; var t = BlockTransform;
            var pts = new List<Point3d> { Position };
            if (btr != null)
                foreach (var id in btr)
                    if (id.Target is Entity e && !(e is AttributeDefinition)) pts.AddRange(e.ExtentPoints().Select(p => t.Apply(p)));
            foreach (var a in AttributeCollection.items) pts.AddRange(a.ExtentPoints());
            return pts;
        }
        public override string Describe() =>
            "block " + Name + " at " + Position + " rotation " + D(Rotation) + " scale " + ScaleFactors +
            string.Concat(AttributeCollection.items.Select(a => " [" + a.Tag + "=" + a.TextString + "]")) + Props();
    }

    public enum HatchPatternType { PreDefined = 1 }
    [Flags]
    public enum HatchLoopTypes { Default = 0, External = 1, Polyline = 2, Derived = 4, Textbox = 8, Outermost = 16, NotClosed = 32, SelfIntersecting = 64, TextIsland = 128, Duplicate = 256 }

    public struct BulgeVertex
    {
        public BulgeVertex(Point2d vertex, double bulge) { Vertex = vertex; Bulge = bulge; }
        public Point2d Vertex { get; set; }
        public double Bulge { get; set; }
    }

    public class BulgeVertexCollection : List<BulgeVertex>
    {
        public new int Add(BulgeVertex v) { base.Add(v); return Count - 1; }
    }

    public class HatchLoop
    {
        public HatchLoop(HatchLoopTypes loopType) { LoopType = loopType; }
        public HatchLoopTypes LoopType { get; set; }
        public BulgeVertexCollection Polyline { get; } = new BulgeVertexCollection();
    }

    public class Hatch : Entity
    {
        private readonly List<HatchLoop> loops = new List<HatchLoop>();
        public string PatternName { get; private set; } = "SOLID";
        public double PatternScale { get; set; } = 1;
        public double PatternAngle { get; set; }
        public int NumberOfLoops => loops.Count;
        public void SetHatchPattern(HatchPatternType patType, string patName) { PatternName = patName; }
        public HatchLoop GetLoopAt(int loopIndex) => loops[loopIndex];
        public void AppendLoop(HatchLoop loop) => loops.Add(loop);
        public void AppendLoop(HatchLoopTypes loopType, ObjectIdCollection dbObjIds)
        {
            var loop = new HatchLoop(loopType | HatchLoopTypes.Polyline);
            foreach (var id in dbObjIds)
            {
                var o = id.Target;
                if (o == null || o.IsErased) throw Err.Fail(Runtime.ErrorStatus.InvalidInput);
                if (o is Curve c)
                {
                    if (!c.IsClosedShape && dbObjIds.Count == 1) throw Err.Fail(Runtime.ErrorStatus.InvalidInput);
                    foreach (var s in c.Segs) loop.Polyline.Add(new BulgeVertex(new Point2d(s.A.X, s.A.Y), s.Bulge));
                }
                else if (o is Entity e)
                    foreach (var p in e.ExtentPoints().Take(4)) loop.Polyline.Add(new BulgeVertex(new Point2d(p.X, p.Y), 0));
            }
            if (loop.Polyline.Count < 2) throw Err.Fail(Runtime.ErrorStatus.InvalidInput);
            loops.Add(loop);
        }
        public void EvaluateHatch(bool underEstimateNumLines) { }
        public override void TransformBy(Matrix3d m)
        {
            foreach (var l in loops)
            {
                var segs = l.Polyline.Select((v, i) => new Seg(new Point3d(v.Vertex.X, v.Vertex.Y, 0),
                    new Point3d(l.Polyline[(i + 1) % l.Polyline.Count].Vertex.X, l.Polyline[(i + 1) % l.Polyline.Count].Vertex.Y, 0), v.Bulge).Transformed(m)).ToList();
                l.Polyline.Clear();
                foreach (var s in segs) l.Polyline.Add(new BulgeVertex(new Point2d(s.A.X, s.A.Y), s.Bulge));
            }
            PatternAngle += TurnOf(m);
        }
        internal override IEnumerable<Point3d> ExtentPoints() => loops.SelectMany(l => l.Polyline).Select(v => new Point3d(v.Vertex.X, v.Vertex.Y, 0));
        public override string Describe() =>
            "pattern " + PatternName + " scale " + D(PatternScale) + " angle " + D(PatternAngle) + " loops " + loops.Count +
            string.Concat(loops.Select(l => " [" + l.LoopType + ": " + string.Join(" ", l.Polyline.Select(v => v.Vertex + (v.Bulge != 0 ? "b" + D(v.Bulge) : ""))) + "]")) + Props();
    }
}
