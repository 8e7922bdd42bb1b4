// Stand-in for Civil 3D's CivilApplication/CivilDocument (Autodesk.Civil.ApplicationServices) and the drawing
// settings the plug-ins read (Autodesk.Civil.Settings). Alignment/corridor members are in CivilDocument.Roads.cs.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Settings;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.Civil.ApplicationServices
{
    /// <summary>
    /// Each call wraps the database in a new document object. Settings are stored per database, so
    /// changes survive new wrappers. They always start in metres, square metres and cubic metres
    /// rather than the units saved in the drawing.
    /// </summary>
    public static class CivilApplication
    {
        public static CivilDocument ActiveDocument
        {
            get
            {
                var doc = AcApp.DocumentManager.MdiActiveDocument;
                return doc == null ? null : CivilDocument.GetCivilDocument(doc.Database);
            }
        }
    }

    public partial class CivilDocument
    {
        internal CivilDocument(Database db) { Database = db; }
        internal Database Database { get; }

        public static CivilDocument GetCivilDocument(Database db) => new CivilDocument(db);

        private static readonly System.Runtime.CompilerServices.ConditionalWeakTable<Database, SettingsRoot> settings =
            new System.Runtime.CompilerServices.ConditionalWeakTable<Database, SettingsRoot>();
        public SettingsRoot Settings => settings.GetValue(Database, d => new SettingsRoot());

        public ObjectIdCollection GetSurfaceIds() => CivilDb.Ids(All<Surface>());
        public ObjectIdCollection GetSiteIds() => CivilDb.Ids(All<Site>());

        internal System.Collections.Generic.IEnumerable<T> All<T>() where T : DBObject => CivilDb.All<T>(Database);
    }
}

namespace Autodesk.Civil.Settings
{
    public class Property<T>
    {
        internal Property(T v) { Value = v; }
        public T Value { get; set; }
    }

    public class SettingsUnit<T>
    {
        internal SettingsUnit(T unit) { Unit = new Property<T>(unit); }
        public Property<T> Unit { get; }
    }

    public class SettingsAmbient
    {
        public SettingsUnit<LinearUnitType> Distance { get; } = new SettingsUnit<LinearUnitType>(LinearUnitType.Meter);
        public SettingsUnit<AreaUnitType> Area { get; } = new SettingsUnit<AreaUnitType>(AreaUnitType.SquareMeter);
        public SettingsUnit<VolumeUnitType> Volume { get; } = new SettingsUnit<VolumeUnitType>(VolumeUnitType.CubicMeter);
    }

    public class SettingsDrawing
    {
        public SettingsAmbient AmbientSettings { get; } = new SettingsAmbient();
    }

    public class SettingsRoot
    {
        public SettingsDrawing DrawingSettings { get; } = new SettingsDrawing();
    }
}
