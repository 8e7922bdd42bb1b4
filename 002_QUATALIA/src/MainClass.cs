/*
 * Registers the QUATALIA command, which shows the main dialog modally inside one transaction on
 * the active drawing and commits that transaction after the dialog closes, so the dialog's edits
 * through it are kept.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;

namespace QUATALIA
{
    /// <summary>
    /// Command entry class.
    /// </summary>
    public class MainClass
    {
        [CommandMethod("QUATALIA")]
        public void Quatalia()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            using (Transaction trans = doc.Database.TransactionManager.StartTransaction())
            {
                // Disposed here: a dialog left to its finalizer is finalized while Mono shuts down.
                using (MainDialog md = new MainDialog())
                {
                    md.ed = doc.Editor;
                    md.trans = trans;
                    // Opens the current space for write through trans, so the dialog can add
                    // entities there; this object is valid only until the transaction ends.
                    md.ms = (BlockTableRecord)trans.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite);
                    Application.ShowModalDialog(md);
                }
                // Runs after the dialog is disposed; if an exception skips it, disposing the
                // uncommitted transaction discards the dialog's changes.
                trans.Commit();
            }
        }
    }
}
