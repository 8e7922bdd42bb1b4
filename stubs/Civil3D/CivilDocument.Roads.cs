// Stand-in for Civil 3D's CivilDocument (Autodesk.Civil.ApplicationServices): the alignment and corridor members.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.Civil.ApplicationServices
{
    public partial class CivilDocument
    {
        /// <summary>
        /// Alignment ids come from a scan of every object in the database, empty when there is
        /// none.
        /// </summary>
        public ObjectIdCollection GetAlignmentIds() => new ObjectIdCollection(Alignments().Select(a => a.ObjectId).ToArray());
        public ObjectIdCollection GetSitelessAlignmentIds() => new ObjectIdCollection(Alignments().Where(a => a.SiteId.IsNull).Select(a => a.ObjectId).ToArray());
        public CorridorCollection CorridorCollection => new CorridorCollection(Database);
        private System.Collections.Generic.IEnumerable<Alignment> Alignments() =>
            Database == null ? Enumerable.Empty<Alignment>() : Database.AllObjects.OfType<Alignment>();
    }
}
