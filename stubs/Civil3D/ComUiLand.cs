// Stand-in for Civil 3D's COM application objects (Autodesk.AECC.Interop.UiLand): AeccApplication (ProgId
// "AeccXUiLand.AeccApplication.11.0") and AeccDocument, an AutoCAD COM document with the land collections.
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Interop;
using Autodesk.AECC.Interop.Land;

namespace Autodesk.AECC.Interop.UiLand
{
    [ProgId("AeccXUiLand.AeccApplication.11.0")]
    public class AeccApplication
    {
        public AeccApplication() { }
        public AeccDocument ActiveDocument
        {
            get
            {
                var doc = Application.DocumentManager.MdiActiveDocument;
                return doc == null ? null : new AeccDocument(doc);
            }
        }
    }

    public class AeccDocument : AcadDocument
    {
        public AeccDocument(Document document) : base(document) { }
        public AeccSurfaces Surfaces => new AeccSurfaces(Database);
        public AeccSurfaceStyles SurfaceStyles => new AeccSurfaceStyles(Database);
        public AeccSites Sites => new AeccSites(Database);
    }
}
