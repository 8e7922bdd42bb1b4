// Stand-in for the CAD application's drawing file (.dwg): the host's own line-based text format.
//
// A drawing is a UTF-8 text file read line by line. '#' starts a comment line; blank lines are ignored.
// A line is split into tokens at spaces; "..." quotes a token with spaces (\" and \\ inside). Numbers use a dot.
// A point is x,y or x,y,z without spaces. Options are key=value tokens after the positional ones, on any record:
// layer=NAME (default 0), color=ACI|r,g,b|BYBLOCK, handle=HEX (kept when the database allows). Records marked (body) are followed
// by body lines up to a line END. Angles in degrees.
//   LINETYPE name ["description"]            LAYER name [color=7] [linetype=Continuous]
//   TEXTSTYLE name [font=file] [height=0]     LINE x,y,z x,y,z        CIRCLE x,y,z radius      POINT x,y,z
//   TEXT x,y,z height "text" [rotation=deg] [style=name] [width=factor] [justify=MiddleCenter align=x,y,z]
//   PLINE [closed] [elevation=z]              (body: x,y [bulge])       2D polyline
//   PLINE2D [closed]                          (body: x,y [bulge])       2D polyline of the older kind
//   PLINE3D [closed]                          (body: x,y,z; SURFACE and FEATURELINE bodies too, one or more a line)
//   HATCH [pattern=SOLID] [scale=1] [angle=0] (body: LOOP [External,Polyline,..], then x,y [bulge] lines of that loop)
//   TABLE x,y,z rows cols [rotation=deg] [rowheight=h,h,..] [colwidth=w,w,..] [merge=r0,c0,r1,c1/..]   (body: row col "text" [rotation=deg] [style=] [height=] [align=MiddleCenter])
//   BLOCK name [base=x,y,z] ... ENDBLOCK      records inside go into the block definition
//   ATTDEF x,y,z height tag ["prompt"] ["default"] [text options as TEXT]   (inside a BLOCK)
//   INSERT name x,y,z [rotation=deg] [scale=s] [@TAG=value ...] [attrs=HEX,..]  (attrs: the attributes' handles)
//   SURFACE name [style=name]                 (body: x,y,z | BOUNDARY outer|hide|show x,y,z ...)   TIN surface
//   SURFACESTYLE name                         surface style (SURFACE style= adds a missing one too)
//   SITE name
//   FEATURELINE name [site=name]              (body: x,y,z)
//   ALIGNMENT name [site=name] [start=0]      (body: LINE x,y x,y | ARC x,y x,y cx,cy cw|ccw | SPIRAL x,y dirDeg length rIn rOut cw|ccw; r 0 = infinite)
//   PROFILE name alignment=name               (body: PVI station elevation [curveLength] [type=circular|asymmetric] [length2=L2])
//   ASSEMBLY name                             (body: SUB name [side=left|right] [attach=sub.point] | POINT offset elevation [codes=A,B] | LINK i j [codes=..] | SHAPE i,j,.. [codes=..])
//   CORRIDOR name                             (body: BASELINE alignment profile | REGION name assembly start end [frequency=10])
//   XDATA handle app code:value ...           extended data (1000:text, 1040:real, 1070:short, 1071:long, 1005:handle)
//   XRECORD key code:value ...                named objects dictionary entry; key may be dict/key; @HANDLE/key = in that object's extension dictionary
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Host
{
    public static partial class DrawingFile
    {
        /// <summary>
        /// Loads a drawing from the text format into a Database in two passes: Parse turns lines
        /// into Rec records through Tokens, nesting body lines up to END and block contents up to
        /// ENDBLOCK, and then a Reader working inside one transaction hands each record to One,
        /// which adds entities to model space or to the block being defined. Commit is reached only
        /// when every record has been read. Tokens takes the first token as the upper-cased kind,
        /// takes unquoted key=value tokens that start with a letter or @ as case-insensitive
        /// options, and takes everything else, quoted text included, as positional arguments. Pre
        /// gives a new object its saved handle when that handle is free, and Keep maps each saved
        /// handle to the new object so that later XDATA and XRECORD lines can reach it by that hex
        /// string. Errors raised while building records are rethrown as FormatException naming the
        /// record's line, unless the message already starts with one.
        /// </summary>
        static readonly CultureInfo IC = CultureInfo.InvariantCulture;

        class Rec
        {
            public int Line; public string Kind; public List<string> Args = new List<string>();
            public Dictionary<string, string> Opt = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            public List<Rec> Body;
            public string O(string k, string d = null) { string v; return Opt.TryGetValue(k, out v) ? v : d; }
            public double D(string k, double d) { var v = O(k); return v == null ? d : Num(v); }
            public string A(int i) { if (i >= Args.Count) throw new FormatException("line " + Line + ": " + Kind + " needs more values"); return Args[i]; }
        }

        public static void Read(Database db, string text)
        {
            var lines = text.Replace("\r", "").Split('\n');
            int i = 0;
            var recs = Parse(lines, ref i, null);
            using (var tr = db.TransactionManager.StartTransaction())
            {
                var r = new Reader { db = db, tr = tr };
                var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead);
                r.Records(recs, (BlockTableRecord)tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite));
                tr.Commit();
            }
        }

        static List<Rec> Parse(string[] lines, ref int i, string until)
        {
            var list = new List<Rec>();
            for (; i < lines.Length; i++)
            {
                var r = Tokens(lines[i], i + 1);
                if (r == null) continue;
                if (until != null && r.Kind == until) return list;
                list.Add(r);
                if (r.Kind == "BLOCK") { i++; r.Body = Parse(lines, ref i, "ENDBLOCK"); }
                else if (HasBody(r.Kind)) { i++; r.Body = Parse(lines, ref i, "END"); }
            }
            if (until != null) throw new FormatException("missing " + until);
            return list;
        }

        static bool HasBody(string k)
        {
            return k == "PLINE" || k == "PLINE2D" || k == "PLINE3D" || k == "HATCH" || k == "TABLE" || k == "SURFACE" || k == "FEATURELINE"
                || k == "ALIGNMENT" || k == "PROFILE" || k == "ASSEMBLY" || k == "CORRIDOR";
        }

        static Rec Tokens(string line, int no)
        {
            var t = line.Trim();
            if (t.Length == 0 || t[0] == '#') return null;
            var r = new Rec { Line = no };
            var sb = new StringBuilder();
            bool quoted = false, any = false, startQuoted = false;
            Action flush = () =>
            {
                if (!any) return;
                var s = sb.ToString(); sb.Clear(); any = false;
                int eq = s.IndexOf('=');
                if (r.Kind == null) r.Kind = s.ToUpperInvariant();
                else if (!startQuoted && eq > 0 && (char.IsLetter(s[0]) || s[0] == '@')) r.Opt[s.Substring(0, eq)] = s.Substring(eq + 1);
                else r.Args.Add(s);
                startQuoted = false;
            };
            for (int i = 0; i < t.Length; i++)
            {
                char c = t[i];
                if (quoted)
                {
                    if (c == '\\' && i + 1 < t.Length) { c = t[++i]; sb.Append(c == 'n' ? '\n' : c); }
                    else if (c == '"') quoted = false;
                    else sb.Append(c);
                }
                else if (c == '"') { if (!any) startQuoted = true; quoted = true; any = true; }
                else if (c == ' ' || c == '\t') flush();
                else { sb.Append(c); any = true; }
            }
            flush();
            return r;
        }

        // colour: an ACI number, r,g,b, BYLAYER or BYBLOCK
        static Color ColorOf(string s)
        {
            var p = s.Split(',');
            if (p.Length == 3) return Color.FromRgb(byte.Parse(p[0]), byte.Parse(p[1]), byte.Parse(p[2]));
            if (s.ToUpperInvariant() == "BYLAYER") return Color.FromColorIndex(ColorMethod.ByLayer, 256);
            if (s.ToUpperInvariant() == "BYBLOCK") return Color.FromColorIndex(ColorMethod.ByBlock, 0);
            return Color.FromColorIndex(ColorMethod.ByAci, short.Parse(s));
        }

        // body of x,y,z tokens, one or more a line
        static IEnumerable<Point3d> Points(Rec r) { return r.Body.SelectMany(b => new[] { b.Kind }.Concat(b.Args)).Select(P3); }

        internal static double Num(string s) { return double.Parse(s, IC); }
        static Point3d P3(string s) { var p = s.Split(','); return new Point3d(Num(p[0]), Num(p[1]), p.Length > 2 ? Num(p[2]) : 0); }
        static Point2d P2(string s) { var p = s.Split(','); return new Point2d(Num(p[0]), Num(p[1])); }
        static double Rad(double deg) { return deg * Math.PI / 180; }

        partial class Reader
        {
            public Database db; public Transaction tr;
            readonly Dictionary<string, ObjectId> named = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);

            ObjectId Named(string kind, string name)
            {
                ObjectId id;
                if (name == null) return ObjectId.Null;
                if (!named.TryGetValue(kind + ":" + name, out id)) throw new FormatException(kind + " \"" + name + "\" not defined");
                return id;
            }

            T Table<T>(ObjectId id) where T : DBObject { return (T)tr.GetObject(id, OpenMode.ForWrite); }

            void Add(BlockTableRecord owner, Entity e, Rec r)
            {
                e.Layer = r.O("layer", "0");
                if (r.O("color") != null) e.Color = ColorOf(r.O("color"));
                Pre(r, e);
                owner.AppendEntity(e);
                tr.AddNewlyCreatedDBObject(e, true);
                Keep(r, e.ObjectId);
            }

            // gives a new object its saved handle when that handle is free
            void Pre(Rec r, DBObject o)
            {
                long h;
                if (r.O("handle") != null && long.TryParse(r.O("handle"), NumberStyles.HexNumber, IC, out h) && db.GetObjectByHandle(h) == null)
                    db.AddDBObject(o, h);
            }

            // saved handle -> new object, so XDATA records find their object again
            readonly Dictionary<string, ObjectId> byHandle = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);
            void Keep(Rec r, ObjectId id) { var h = r.O("handle"); if (h != null) byHandle[h] = id; }

            static TypedValue TV(string s)
            {
                int i = s.IndexOf(':');
                short code = short.Parse(s.Substring(0, i)); var v = s.Substring(i + 1);
                if ((code >= 40 && code < 60) || (code >= 1040 && code <= 1042) || (code >= 140 && code < 150)) return new TypedValue(code, Num(v));
                if ((code >= 60 && code < 80) || code == 1070 || (code >= 170 && code < 180) || (code >= 270 && code < 290)) return new TypedValue(code, short.Parse(v));
                if ((code >= 90 && code < 100) || code == 1071) return new TypedValue(code, int.Parse(v));
                return new TypedValue(code, v);
            }

            DBObject Target(string hex)
            {
                ObjectId id;
                var o = byHandle.TryGetValue(hex, out id) ? tr.GetObject(id, OpenMode.ForWrite) : db.GetObjectByHandle(Session.ParseHandle(hex));
                if (o == null) throw new FormatException("no object with handle " + hex);
                if (!o.IsWriteEnabled) o = tr.GetObject(o.ObjectId, OpenMode.ForWrite);
                return o;
            }

            void XData(Rec r)
            {
                var o = Target(r.A(0));
                var app = r.A(1);
                var rat = Table<RegAppTable>(db.RegAppTableId);
                if (!rat.Has(app)) { var ra = new RegAppTableRecord { Name = app }; rat.Add(ra); tr.AddNewlyCreatedDBObject(ra, true); }
                o.XData = new ResultBuffer(new[] { new TypedValue((int)DxfCode.ExtendedDataRegAppName, app) }.Concat(r.Args.Skip(2).Select(TV)).ToArray());
            }

            // XRECORD dict/.../key, or @HANDLE/dict/.../key in the extension dictionary of that object
            void XRecord(Rec r)
            {
                var path = r.A(0).Split('/');
                DBDictionary d;
                if (path[0].StartsWith("@"))
                {
                    var o = Target(path[0].Substring(1));
                    long h;  // the extension dictionary takes the next handle: move it up to the saved one
                    if (o.ExtensionDictionary.IsNull && long.TryParse(r.O("dict"), NumberStyles.HexNumber, IC, out h) && h > db.Handseed.Value) db.Handseed = new Handle(h);
                    o.CreateExtensionDictionary();
                    d = Table<DBDictionary>(o.ExtensionDictionary);
                    path = path.Skip(1).ToArray();
                }
                else d = Table<DBDictionary>(db.NamedObjectsDictionaryId);
                for (int i = 0; i < path.Length - 1; i++)
                {
                    if (d.Contains(path[i])) { d = (DBDictionary)tr.GetObject(d.GetAt(path[i]), OpenMode.ForWrite); continue; }
                    var nd = new DBDictionary();
                    d.SetAt(path[i], nd); tr.AddNewlyCreatedDBObject(nd, true); d = nd;
                }
                var x = new Xrecord { Data = new ResultBuffer(r.Args.Skip(1).Select(TV).ToArray()) };
                Pre(r, x);
                d.SetAt(path[path.Length - 1], x); tr.AddNewlyCreatedDBObject(x, true);
            }

            public void Records(List<Rec> recs, BlockTableRecord owner)
            {
                foreach (var r in recs)
                {
                    try { One(r, owner); }
                    catch (Exception ex) when (!ex.Message.StartsWith("line ")) { throw new FormatException("line " + r.Line + " (" + r.Kind + "): " + ex.Message, ex); }
                }
            }

            void Text(DBText t, Rec r)
            {
                t.Rotation = Rad(r.D("rotation", 0));
                t.WidthFactor = r.D("width", 1);
                if (r.O("style") != null) t.TextStyleId = ((TextStyleTable)tr.GetObject(db.TextStyleTableId, OpenMode.ForRead))[r.O("style")];
                if (r.O("justify") != null) t.Justify = (AttachmentPoint)System.Enum.Parse(typeof(AttachmentPoint), r.O("justify"), true);
                if (r.O("align") != null) t.AlignmentPoint = P3(r.O("align"));
            }

            void One(Rec r, BlockTableRecord owner)
            {
                switch (r.Kind)
                {
                    case "LINETYPE":
                        {
                            var lt = Table<LinetypeTable>(db.LinetypeTableId);
                            if (lt.Has(r.A(0))) break;
                            var rec = new LinetypeTableRecord { Name = r.A(0), AsciiDescription = r.Args.Count > 1 ? r.Args[1] : "" };
                            Pre(r, rec);
                            lt.Add(rec); tr.AddNewlyCreatedDBObject(rec, true);
                            break;
                        }
                    case "LAYER":
                        {
                            var lt = Table<LayerTable>(db.LayerTableId);
                            LayerTableRecord rec;
                            if (lt.Has(r.A(0))) rec = (LayerTableRecord)tr.GetObject(lt[r.A(0)], OpenMode.ForWrite);
                            else { rec = new LayerTableRecord { Name = r.A(0) }; Pre(r, rec); lt.Add(rec); tr.AddNewlyCreatedDBObject(rec, true); }
                            if (r.O("color") != null) rec.Color = ColorOf(r.O("color"));
                            var ltn = r.O("linetype");
                            if (ltn != null)
                            {
                                var lts = (LinetypeTable)tr.GetObject(db.LinetypeTableId, OpenMode.ForRead);
                                rec.LinetypeObjectId = lts[ltn];
                            }
                            break;
                        }
                    case "TEXTSTYLE":
                        {
                            var ts = Table<TextStyleTable>(db.TextStyleTableId);
                            TextStyleTableRecord rec;
                            if (ts.Has(r.A(0))) rec = (TextStyleTableRecord)tr.GetObject(ts[r.A(0)], OpenMode.ForWrite);
                            else { rec = new TextStyleTableRecord { Name = r.A(0) }; Pre(r, rec); ts.Add(rec); tr.AddNewlyCreatedDBObject(rec, true); }
                            if (r.O("font") != null) rec.FileName = r.O("font");
                            rec.TextSize = r.D("height", rec.TextSize);
                            break;
                        }
                    case "LINE": Add(owner, new Line(P3(r.A(0)), P3(r.A(1))), r); break;
                    case "CIRCLE": Add(owner, new Circle(P3(r.A(0)), Vector3d.ZAxis, Num(r.A(1))), r); break;
                    case "POINT": Add(owner, new DBPoint(P3(r.A(0))), r); break;
                    case "TEXT":
                        {
                            var t = new DBText { Position = P3(r.A(0)), Height = Num(r.A(1)), TextString = r.A(2) };
                            Text(t, r);
                            Add(owner, t, r);
                            break;
                        }
                    case "PLINE":
                    case "PLINE2D":
                        {
                            var pl = new Polyline();
                            int n = 0;
                            foreach (var v in r.Body) pl.AddVertexAt(n++, P2(v.Kind), v.Args.Count > 0 ? Num(v.Args[0]) : 0, 0, 0);
                            pl.Closed = r.Args.Contains("closed");
                            pl.Elevation = r.D("elevation", 0);
                            Add(owner, r.Kind == "PLINE2D" ? (Entity)pl.ConvertTo(false) : pl, r);
                            break;
                        }
                    case "PLINE3D":
                        {
                            var pts = new Point3dCollection();
                            foreach (var v in Points(r)) pts.Add(v);
                            Add(owner, new Polyline3d(Poly3dType.SimplePoly, pts, r.Args.Contains("closed")), r);
                            break;
                        }
                    case "HATCH":
                        {
                            var h = new Hatch();
                            Add(owner, h, r);
                            h.SetHatchPattern(HatchPatternType.PreDefined, r.O("pattern", "SOLID"));
                            h.PatternScale = r.D("scale", 1);
                            h.PatternAngle = Rad(r.D("angle", 0));
                            var loop = new HatchLoop(HatchLoopTypes.External);
                            foreach (var v in r.Body.Concat(new[] { new Rec { Kind = "LOOP" } }))
                            {
                                if (v.Kind != "LOOP") { loop.Polyline.Add(new BulgeVertex(P2(v.Kind), v.Args.Count > 0 ? Num(v.Args[0]) : 0)); continue; }
                                if (loop.Polyline.Count > 0) h.AppendLoop(loop);
                                loop = new HatchLoop(v.Args.Count > 0 ? (HatchLoopTypes)System.Enum.Parse(typeof(HatchLoopTypes), v.Args[0], true)
                                    : h.NumberOfLoops == 0 ? HatchLoopTypes.External : HatchLoopTypes.Default);
                            }
                            h.EvaluateHatch(true);
                            break;
                        }
                    case "TABLE":
                        {
                            var t = new Table { Position = P3(r.A(0)), Rotation = Rad(r.D("rotation", 0)) };
                            t.SetSize(int.Parse(r.A(1)), int.Parse(r.A(2)));
                            var rh = (r.O("rowheight") ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                            var cw = (r.O("colwidth") ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                            for (int i = 0; i < rh.Length && i < t.Rows.Count; i++) t.Rows[i].Height = Num(rh[i]);
                            for (int i = 0; i < cw.Length && i < t.Columns.Count; i++) t.Columns[i].Width = Num(cw[i]);
                            foreach (var m in (r.O("merge") ?? "").Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries).Select(x => x.Split(',').Select(int.Parse).ToArray()))
                                t.MergeCells(CellRange.Create(t, m[0], m[1], m[2], m[3]));
                            foreach (var c in r.Body)
                            {
                                var cell = t.Cells[int.Parse(c.Kind), int.Parse(c.A(0))];
                                cell.TextString = c.Args.Count > 1 ? c.Args[1] : "";
                                if (c.O("rotation") != null) cell.Contents[0].Rotation = Rad(c.D("rotation", 0));
                                if (c.O("style") != null) cell.TextStyleId = ((TextStyleTable)tr.GetObject(db.TextStyleTableId, OpenMode.ForRead))[c.O("style")];
                                if (c.O("height") != null) cell.TextHeight = c.D("height", 0);
                                if (c.O("align") != null) cell.Alignment = (CellAlignment)System.Enum.Parse(typeof(CellAlignment), c.O("align"), true);
                            }
                            Add(owner, t, r);
                            break;
                        }
                    case "BLOCK":
                        {
                            var bt = Table<BlockTable>(db.BlockTableId);
                            var b = new BlockTableRecord { Name = r.A(0), Origin = r.O("base") != null ? P3(r.O("base")) : Point3d.Origin };
                            Pre(r, b); bt.Add(b); tr.AddNewlyCreatedDBObject(b, true);
                            Records(r.Body, b);
                            break;
                        }
                    case "ATTDEF":
                        {
                            var a = new AttributeDefinition { Position = P3(r.A(0)), Height = Num(r.A(1)), Tag = r.A(2) };
                            if (r.Args.Count > 3) a.Prompt = r.Args[3];
                            if (r.Args.Count > 4) a.TextString = r.Args[4];
                            Text(a, r);
                            Add(owner, a, r);
                            break;
                        }
                    case "INSERT":
                        {
                            var bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead);
                            var bid = bt[r.A(0)];
                            var br = new BlockReference(P3(r.A(1)), bid) { Rotation = Rad(r.D("rotation", 0)) };
                            var s = r.D("scale", 1);
                            br.ScaleFactors = new Scale3d(s, s, s);
                            Add(owner, br, r);
                            var def = (BlockTableRecord)tr.GetObject(bid, OpenMode.ForRead);
                            var saved = new Queue<string>((r.O("attrs") ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
                            foreach (ObjectId id in def)
                            {
                                var ad = tr.GetObject(id, OpenMode.ForRead) as AttributeDefinition;
                                if (ad == null) continue;
                                var ar = new AttributeReference();
                                ar.SetAttributeFromBlock(ad, br.BlockTransform);
                                ar.TextString = r.O("@" + ad.Tag, ad.TextString);
                                long h; // the saved handle, when free
                                if (saved.Count > 0 && long.TryParse(saved.Dequeue(), NumberStyles.HexNumber, IC, out h) && db.GetObjectByHandle(h) == null) db.AddDBObject(ar, h);
                                br.AttributeCollection.AppendAttribute(ar);
                                tr.AddNewlyCreatedDBObject(ar, true);
                            }
                            break;
                        }
                    case "XDATA": XData(r); break;
                    case "XRECORD": XRecord(r); break;
                    default:
                        if (!Civil(r)) throw new FormatException("line " + r.Line + ": unknown record " + r.Kind);
                        break;
                }
            }
        }
    }
}
