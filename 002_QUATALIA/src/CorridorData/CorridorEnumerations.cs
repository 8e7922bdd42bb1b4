/*
 * Two enums name corridor code types and subassembly elements. Both give None, Point, Link and
 * Shape the values 0 to 3, so a cast between them keeps the member name.
 */
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Civil.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;

namespace QUATALIA.CorridorData
{
    internal enum CodeTypeEnum
    {
        None = 0,
        Point = 1,
        Link = 2,
        Shape = 3
    }

    internal enum SubassemblyElementEnum
    {
        None = 0,
        Point = 1,
        Link = 2,
        Shape = 3
    }
}
