// Stand-in for Civil 3D's feature lines (Autodesk.Civil.DatabaseServices.FeatureLine): a 3D polyline of points on a site.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.Civil
{
    public enum FeatureLinePointType { AllPoints = 3 }
}

namespace Autodesk.Civil.DatabaseServices
{
    public class FeatureLine : Feature
    {
        internal readonly List<Point3d> Points = new List<Point3d>();
        public ObjectId SiteId { get; internal set; }

        /// <summary>
        /// The point type is ignored here, so every stored point is returned. Civil 3D filters by
        /// it, for example PI points only or elevation points only.
        /// </summary>
        public Point3dCollection GetPoints(FeatureLinePointType type) => new Point3dCollection(Points.ToArray());

        public double Length3D => Points.Zip(Points.Skip(1), (a, b) => a.DistanceTo(b)).Sum();

        // A new 3D polyline through the points (not in the drawing).
        public Curve BaseCurve => new Polyline3d(Poly3dType.SimplePoly, new Point3dCollection(Points.ToArray()), false) { Layer = Layer };

        public override Extents3d GeometricExtents
        {
            get
            {
                var e = new Extents3d(Points[0], Points[0]);
                foreach (var p in Points) e.AddPoint(p);
                return e;
            }
        }

        public override object AcadObject => ObjectId.IsNull ? null : new Autodesk.AECC.Interop.Land.AeccLandFeatureLine(ObjectId);

        public override string Describe() => "\"" + Name + "\" points " + string.Join(" ", Points.Select(p => p.ToString()));
    }
}
