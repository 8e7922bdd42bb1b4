// Stand-in for the CAD application's drawing save: writes a database in the host's text format (see DrawingFile.cs).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Host
{
    public static partial class DrawingFile
    {
        // exact (round-trip) numbers, without the noise digits of values that are meant to be short
        static string F(double v) { var r = Math.Round(v, 9); return (Math.Abs(r - v) < 1e-12 ? r : v).ToString("R", IC); }
        static string F(Point3d p) { return F(p.X) + "," + F(p.Y) + "," + F(p.Z); }
        static string F(Point2d p) { return F(p.X) + "," + F(p.Y); }
        static string Deg(double rad) { return F(rad * 180 / Math.PI); }
        static string Q(string s)
        {
            s = s ?? "";
            if (s.Length > 0 && s.IndexOfAny(new[] { ' ', '"', '\\', '\n', '\t', '=' }) < 0) return s;
            return "\"" + s.Replace("\\", "\\\\").Replace("\"", "\\\"").Replace("\n", "\\n") + "\"";
        }

        public static void Write(Database db, TextWriter w)
        {
            using (var tr = db.TransactionManager.StartTransaction())
            {
                new Writer { db = db, tr = tr, w = w }.All();
                tr.Commit();
            }
        }

        partial class Writer
        {
            public Database db; public Transaction tr; public TextWriter w;
            T Get<T>(ObjectId id) where T : DBObject { return tr.GetObject(id, OpenMode.ForRead) as T; }

            IEnumerable<T> Recs<T>(ObjectId table) where T : SymbolTableRecord
            {
                foreach (ObjectId id in Get<SymbolTable>(table)) { var r = Get<T>(id); if (r != null && !r.IsErased) yield return r; }
            }

            readonly List<KeyValuePair<long, string>> items = new List<KeyValuePair<long, string>>();
            void Item(DBObject o, string text) { items.Add(new KeyValuePair<long, string>(o.Handle.Value, text)); }
            static string H(DBObject o) { return " handle=" + o.Handle; }

            // Top-level records in handle order (creation order), so a reopened drawing gets the same handles.
            public void All()
            {
                w.WriteLine("# drawing saved by the host");
                foreach (var r in Recs<LinetypeTableRecord>(db.LinetypeTableId))
                    if (r.Name != "ByBlock" && r.Name != "ByLayer" && r.Name != "Continuous")
                        Item(r, "LINETYPE " + Q(r.Name) + (string.IsNullOrEmpty(r.AsciiDescription) ? "" : " " + Q(r.AsciiDescription)) + H(r));
                foreach (var r in Recs<LayerTableRecord>(db.LayerTableId))
                {
                    var lt = r.LinetypeObjectId.IsNull ? null : Get<LinetypeTableRecord>(r.LinetypeObjectId);
                    Item(r, "LAYER " + Q(r.Name) + " color=" + r.Color + (lt != null ? " linetype=" + Q(lt.Name) : "") + H(r));
                }
                foreach (var r in Recs<TextStyleTableRecord>(db.TextStyleTableId))
                    Item(r, "TEXTSTYLE " + Q(r.Name) + (string.IsNullOrEmpty(r.FileName) ? "" : " font=" + Q(r.FileName)) + (r.TextSize != 0 ? " height=" + F(r.TextSize) : "") + H(r));
                // Only model space and non-layout block definitions are written, so entities in
                // paper space layouts are not saved, unlike an AutoCAD save, which keeps every
                // layout and its contents.
                foreach (var b in Recs<BlockTableRecord>(db.BlockTableId))
                {
                    if (b.Name == BlockTableRecord.ModelSpace) foreach (var e in Entities(b)) Item(e.Key, e.Value);
                    else if (!b.IsLayout)
                        Item(b, "BLOCK " + Q(b.Name) + " base=" + F(b.Origin) + H(b) + string.Concat(Entities(b).Select(e => "\n" + e.Value)) + "\nENDBLOCK");
                }
                Civil();
                Dict(db.NamedObjectsDictionaryId, "", null);
                foreach (var o in db.AllObjects)
                    if (!o.ExtensionDictionary.IsNull && !o.ExtensionDictionary.IsErased) Dict(o.ExtensionDictionary, "@" + o.Handle + "/", " dict=" + o.ExtensionDictionary.Handle);
                foreach (var i in items.OrderBy(i => i.Key)) w.WriteLine(i.Value);
                XData();
            }

            IEnumerable<KeyValuePair<DBObject, string>> Entities(BlockTableRecord b)
            {
                foreach (ObjectId id in b)
                {
                    var e = Get<Entity>(id);
                    if (e == null || e.IsErased || IsCivil(e)) continue;
                    // An entity type that Ent has no branch for is left out and replaced by a "#
                    // not saved" comment line. An AutoCAD save keeps every entity in the drawing.
                    yield return new KeyValuePair<DBObject, string>(e, Ent(e) ?? "# not saved: " + e.GetType().Name + " " + e.Handle);
                }
            }

            // layer=, color= (when not BYLAYER) and handle= of a record
            string Opts(DBObject o)
            {
                var e = o as Entity;
                // Only layer, a non-BYLAYER color and the handle are written for an entity. An
                // AutoCAD save also keeps properties such as linetype, lineweight and
                // transparency, which this stub drops.
                return (e != null ? " layer=" + Q(e.Layer) + (e.Color.IsByLayer ? "" : " color=" + e.Color) : "") + H(o);
            }

            string TextOpts(DBText t)
            {
                var st = t.TextStyleId.IsNull ? null : Get<TextStyleTableRecord>(t.TextStyleId);
                return (t.Rotation != 0 ? " rotation=" + Deg(t.Rotation) : "") + (st != null ? " style=" + Q(st.Name) : "")
                    + (t.WidthFactor != 1 ? " width=" + F(t.WidthFactor) : "")
                    + (t.Justify != AttachmentPoint.BaseLeft ? " justify=" + t.Justify + " align=" + F(t.AlignmentPoint) : "");
            }

            string Ent(Entity e)
            {
                var sb = new StringBuilder();
                if (e is Line)
                {
                    var l = (Line)e;
                    return "LINE " + F(l.StartPoint) + " " + F(l.EndPoint) + Opts(e);
                }
                if (e is Circle) { var c = (Circle)e; return "CIRCLE " + F(c.Center) + " " + F(c.Radius) + Opts(e); }
                if (e is DBPoint) return "POINT " + F(((DBPoint)e).Position) + Opts(e);
                if (e is AttributeDefinition)
                {
                    var a = (AttributeDefinition)e;
                    return "ATTDEF " + F(a.Position) + " " + F(a.Height) + " " + Q(a.Tag) + " " + Q(a.Prompt) + " " + Q(a.TextString) + TextOpts(a) + Opts(e);
                }
                if (e is DBText)
                {
                    var t = (DBText)e;
                    return "TEXT " + F(t.Position) + " " + F(t.Height) + " " + Q(t.TextString) + TextOpts(t) + Opts(e);
                }
                if (e is Polyline || e is Polyline2d)
                {
                    var p = e as Polyline;
                    if (p == null) { p = new Polyline(); p.ConvertFrom(e, false); }
                    sb.Append((e is Polyline2d ? "PLINE2D" : "PLINE") + (p.Closed ? " closed" : "") + (p.Elevation != 0 ? " elevation=" + F(p.Elevation) : "") + Opts(e));
                    for (int i = 0; i < p.NumberOfVertices; i++)
                    {
                        sb.Append("\n  " + F(p.GetPoint2dAt(i)));
                        if (p.GetBulgeAt(i) != 0) sb.Append(" " + F(p.GetBulgeAt(i)));
                    }
                    return sb.Append("\nEND").ToString();
                }
                if (e is Polyline3d)
                {
                    var p = (Polyline3d)e;
                    sb.Append("PLINE3D" + (p.Closed ? " closed" : "") + Opts(e));
                    foreach (ObjectId vid in p) sb.Append("\n  " + F(Get<PolylineVertex3d>(vid).Position));
                    return sb.Append("\nEND").ToString();
                }
                if (e is Hatch)
                {
                    var h = (Hatch)e;
                    sb.Append("HATCH pattern=" + Q(h.PatternName) + " scale=" + F(h.PatternScale) + " angle=" + Deg(h.PatternAngle) + Opts(e));
                    for (int i = 0; i < h.NumberOfLoops; i++)
                    {
                        sb.Append("\n  LOOP " + h.GetLoopAt(i).LoopType.ToString().Replace(" ", ""));
                        foreach (BulgeVertex v in h.GetLoopAt(i).Polyline)
                            sb.Append("\n  " + F(v.Vertex) + (v.Bulge != 0 ? " " + F(v.Bulge) : ""));
                    }
                    return sb.Append("\nEND").ToString();
                }
                if (e is Table)
                {
                    var t = (Table)e;
                    int rows = t.Rows.Count, cols = t.Columns.Count;
                    sb.Append("TABLE " + F(t.Position) + " " + rows + " " + cols + (t.Rotation != 0 ? " rotation=" + Deg(t.Rotation) : "") + Opts(e));
                    sb.Append(" rowheight=" + string.Join(",", Enumerable.Range(0, rows).Select(i => F(t.Rows[i].Height))));
                    sb.Append(" colwidth=" + string.Join(",", Enumerable.Range(0, cols).Select(i => F(t.Columns[i].Width))));
                    var merges = new List<string>();
                    for (int r = 0; r < rows; r++)
                        for (int c = 0; c < cols; c++)
                        {
                            var m = t.Cells[r, c].GetMergeRange();
                            if (t.Cells[r, c].IsMerged == true && m.TopRow == r && m.LeftColumn == c) merges.Add(r + "," + c + "," + m.BottomRow + "," + m.RightColumn);
                        }
                    if (merges.Count > 0) sb.Append(" merge=" + string.Join("/", merges));
                    for (int r = 0; r < rows; r++)
                        for (int c = 0; c < cols; c++)
                        {
                            var cell = t.Cells[r, c];
                            var st = cell.TextStyleId.HasValue && !cell.TextStyleId.Value.IsNull ? Get<TextStyleTableRecord>(cell.TextStyleId.Value) : null;
                            // Only the rotation of a cell's first content is written. AutoCAD
                            // table cells can hold several contents, each with its own settings.
                            var o = (cell.Contents[0].Rotation != 0 ? " rotation=" + Deg(cell.Contents[0].Rotation) : "") + (st != null ? " style=" + Q(st.Name) : "")
                                + (cell.TextHeight.HasValue ? " height=" + F(cell.TextHeight.Value) : "") + (cell.Alignment.HasValue ? " align=" + cell.Alignment.Value : "");
                            if (!string.IsNullOrEmpty(cell.TextString) || o != "") sb.Append("\n  " + r + " " + c + " " + Q(cell.TextString) + o);
                        }
                    return sb.Append("\nEND").ToString();
                }
                if (e is BlockReference)
                {
                    var br = (BlockReference)e;
                    var def = Get<BlockTableRecord>(br.BlockTableRecord);
                    sb.Append("INSERT " + Q(def.Name) + " " + F(br.Position));
                    if (br.Rotation != 0) sb.Append(" rotation=" + Deg(br.Rotation));
                    // Only the X scale factor is written. AutoCAD block references keep separate
                    // X, Y and Z scale factors, so a non-uniform scale is lost here.
                    if (br.ScaleFactors.X != 1) sb.Append(" scale=" + F(br.ScaleFactors.X));
                    var handles = new List<string>();
                    foreach (ObjectId aid in br.AttributeCollection)
                    {
                        var a = Get<AttributeReference>(aid);
                        if (a != null) { sb.Append(" @" + a.Tag + "=" + Q(a.TextString)); handles.Add(a.Handle.ToString()); }
                    }
                    if (handles.Count > 0) sb.Append(" attrs=" + string.Join(",", handles));
                    return sb.Append(Opts(e)).ToString();
                }
                return null;
            }

            // XData of every object and the named objects dictionary's Xrecords.
            void XData()
            {
                foreach (var o in db.AllObjects)
                {
                    var rb = o.XData;
                    if (rb == null) continue;
                    string app = null; var sb = new StringBuilder();
                    foreach (TypedValue tv in rb)
                    {
                        if (tv.TypeCode == (short)DxfCode.ExtendedDataRegAppName)
                        {
                            if (app != null) w.WriteLine("XDATA " + o.Handle + " " + Q(app) + sb);
                            app = (string)tv.Value; sb.Clear();
                        }
                        else sb.Append(" " + Q(tv.TypeCode + ":" + Convert.ToString(tv.Value, IC)));
                    }
                    if (app != null) w.WriteLine("XDATA " + o.Handle + " " + Q(app) + sb);
                }
            }

            void Dict(ObjectId id, string prefix, string dict)
            {
                var d = Get<DBDictionary>(id);
                if (d == null) return;
                foreach (DBDictionaryEntry en in d)
                {
                    var o = Get<DBObject>(en.Value);
                    if (o is DBDictionary) Dict(en.Value, prefix + en.Key + "/", dict);
                    else if (o is Xrecord && ((Xrecord)o).Data != null)
                        Item(o, "XRECORD " + Q(prefix + en.Key) + string.Concat(((Xrecord)o).Data.Cast<TypedValue>().Select(tv => " " + Q(tv.TypeCode + ":" + Convert.ToString(tv.Value, IC)))) + dict + H(o));
                }
            }
        }
    }
}
