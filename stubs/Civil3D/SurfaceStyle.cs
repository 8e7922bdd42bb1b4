// Stand-in for Civil 3D's surface styles (Autodesk.Civil.DatabaseServices.Styles.SurfaceStyle), kept in the drawing.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AECC.Interop.Land;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class SurfaceStyle : Autodesk.AutoCAD.DatabaseServices.DBObject
    {
        public string Name { get; set; } = "";
        internal readonly AeccSurfaceBoundaryStyle Boundary = new AeccSurfaceBoundaryStyle();
        internal readonly AeccSurfaceContourStyle Contour = new AeccSurfaceContourStyle();

        // The drawing's surface styles; a drawing without any gets "Standard".
        internal static System.Collections.Generic.List<SurfaceStyle> All(Database db)
        {
            var l = CivilDb.All<SurfaceStyle>(db).ToList();
            if (l.Count == 0 && db != null)
            {
                var s = new SurfaceStyle { Name = "Standard" };
                db.AddDBObject(s);
                l.Add(s);
            }
            return l;
        }

        internal static SurfaceStyle Find(Database db, string name) => All(db).FirstOrDefault(s => s.Name == name);

        public override string Describe() => "\"" + Name + "\" contours minor=" + Contour.MinorContourInterval + " major=" + Contour.MajorContourInterval;
    }
}
