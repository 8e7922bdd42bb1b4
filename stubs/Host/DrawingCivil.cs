// Stand-in for the CAD application's drawing file: the Civil records (surfaces, sites, alignments, profiles,
// feature lines, assemblies, corridors) of the host's text format (see DrawingFile.cs), made through CivilHostApi.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using AcEntity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Api = Autodesk.Civil.ApplicationServices.CivilHostApi;

namespace Host
{
    public static partial class DrawingFile
    {
        /// <summary>
        /// Reads and writes the Civil records of the text drawing format. On reading, One passes
        /// any record kind it does not handle itself to Civil, which raises the database handle
        /// seed to the record's saved handle, builds the object through CivilHostApi, and stores it
        /// in the named map under "KIND:name" (profiles under "PROFILE:alignment/name") so later
        /// SITE, ALIGNMENT, PROFILE and ASSEMBLY references can be resolved; a record must
        /// therefore come after everything it refers to, and an unexpected body line throws a
        /// FormatException. On writing, Writer.Civil emits styles, sites, surfaces, feature lines,
        /// alignments, profiles, assemblies and corridors in that order, so reading its output back
        /// finds each reference already defined. Codes splits a codes= option into an array, and
        /// Enum falls back to its default when a value is missing or cannot be parsed.
        /// </summary>
        static string[] Codes(Rec r) { var c = r.O("codes"); return c == null ? new string[0] : c.Split(','); }
        static T Enum<T>(string s, T d) where T : struct { T v; return s != null && System.Enum.TryParse(s, true, out v) ? v : d; }

        partial class Reader
        {
            ObjectId Made(Rec r, string key, ObjectId id)
            {
                named[key] = id;
                Keep(r, id);
                if (r.O("color") != null) ((AcEntity)tr.GetObject(id, OpenMode.ForWrite)).Color = ColorOf(r.O("color"));
                return id;
            }

            bool Civil(Rec r)
            {
                var layer = r.O("layer", "0");
                long h;  // the factory's object takes the next handle: move it up to the saved one
                if (long.TryParse(r.O("handle"), System.Globalization.NumberStyles.HexNumber, IC, out h) && h > db.Handseed.Value) db.Handseed = new Handle(h);
                switch (r.Kind)
                {
                    case "SURFACESTYLE":
                        if (!db.AllObjects.OfType<SurfaceStyle>().Any(x => x.Name == r.A(0)))
                        {
                            var st = new SurfaceStyle { Name = r.A(0) };
                            Pre(r, st); db.AddDBObject(st); tr.AddNewlyCreatedDBObject(st, true);
                        }
                        return true;
                    case "SURFACE":
                        {
                            var pts = Points(new Rec { Body = r.Body.Where(b => b.Kind != "BOUNDARY").ToList() }).ToList();
                            var id = Made(r, "SURFACE:" + r.A(0), Api.AddTinSurface(db, r.A(0), pts, r.O("style"), layer));
                            foreach (var b in r.Body.Where(b => b.Kind == "BOUNDARY"))
                                Api.AddSurfaceBoundary(id, Enum(b.A(0), SurfaceBoundaryType.Outer), b.Args.Skip(1).Select(P3).ToList());
                            return true;
                        }
                    case "SITE": Made(r, "SITE:" + r.A(0), Api.AddSite(db, r.A(0))); return true;
                    case "FEATURELINE": Made(r, "FEATURELINE:" + r.A(0), Api.AddFeatureLine(db, r.A(0), Points(r).ToList(), Named("SITE", r.O("site")), layer)); return true;
                    case "ALIGNMENT":
                        {
                            var id = Made(r, "ALIGNMENT:" + r.A(0), Api.CreateAlignment(db, r.A(0), Named("SITE", r.O("site")), layer, r.D("start", 0)));
                            foreach (var b in r.Body)
                            {
                                if (b.Kind == "LINE") Api.AddAlignmentLine(id, P2(b.A(0)), P2(b.A(1)));
                                else if (b.Kind == "ARC") Api.AddAlignmentArc(id, P2(b.A(0)), P2(b.A(1)), P2(b.A(2)), b.A(3).ToLowerInvariant() == "cw");
                                else if (b.Kind == "SPIRAL")
                                    Api.AddAlignmentSpiral(id, P2(b.A(0)), Rad(Num(b.A(1))), Num(b.A(2)), Num(b.A(3)), Num(b.A(4)), b.A(5).ToLowerInvariant() == "cw");
                                else throw new FormatException("line " + b.Line + ": LINE, ARC or SPIRAL expected");
                            }
                            return true;
                        }
                    case "PROFILE":
                        {
                            var al = r.O("alignment");
                            var id = Made(r, "PROFILE:" + al + "/" + r.A(0), Api.CreateProfile(Named("ALIGNMENT", al), r.A(0), layer));
                            foreach (var b in r.Body)
                            {
                                var t = b.O("type");
                                var type = t == "circular" ? ProfileEntityType.Circular : t == "asymmetric" ? ProfileEntityType.ParabolaAsymmetric : ProfileEntityType.ParabolaSymmetric;
                                Api.AddProfilePvi(id, Num(b.A(0)), Num(b.A(1)), b.Args.Count > 2 ? Num(b.A(2)) : 0, type, b.D("length2", 0));
                            }
                            return true;
                        }
                    case "ASSEMBLY":
                        {
                            var id = Made(r, "ASSEMBLY:" + r.A(0), Api.CreateAssembly(db, r.A(0), layer));
                            var sub = ObjectId.Null;
                            foreach (var b in r.Body)
                            {
                                if (b.Kind == "SUB")
                                {
                                    var at = (b.O("attach") ?? "-1.-1").Split('.');
                                    sub = Api.AddSubassembly(id, b.A(0), Enum(b.O("side"), SubassemblySideType.None), int.Parse(at[0]), int.Parse(at[1]));
                                }
                                else if (sub.IsNull) throw new FormatException("line " + b.Line + ": SUB expected");
                                else if (b.Kind == "POINT") Api.AddSubassemblyPoint(sub, Num(b.A(0)), Num(b.A(1)), Codes(b));
                                else if (b.Kind == "LINK") Api.AddSubassemblyLink(sub, int.Parse(b.A(0)), int.Parse(b.A(1)), Codes(b));
                                else if (b.Kind == "SHAPE") Api.AddSubassemblyShape(sub, b.A(0).Split(',').Select(int.Parse).ToArray(), Codes(b));
                                else throw new FormatException("line " + b.Line + ": SUB, POINT, LINK or SHAPE expected");
                            }
                            return true;
                        }
                    case "CORRIDOR":
                        {
                            var id = Made(r, "CORRIDOR:" + r.A(0), Api.CreateCorridor(db, r.A(0), layer));
                            int bl = -1;
                            foreach (var b in r.Body)
                            {
                                if (b.Kind == "BASELINE") bl = Api.AddBaseline(id, Named("ALIGNMENT", b.A(0)), Named("PROFILE", b.A(0) + "/" + b.A(1)));
                                else if (b.Kind == "REGION" && bl >= 0)
                                    Api.AddRegion(id, bl, b.A(0), Named("ASSEMBLY", b.A(1)), Num(b.A(2)), Num(b.A(3)), b.D("frequency", 10));
                                else throw new FormatException("line " + b.Line + ": BASELINE, then REGION expected");
                            }
                            return true;
                        }
                }
                return false;
            }
        }

        partial class Writer
        {
            bool IsCivil(AcEntity e) { return e.GetType().Namespace.StartsWith("Autodesk.Civil"); }

            string NameOf(ObjectId id) { var o = id.IsNull ? null : Get<DBObject>(id); return o is Site ? ((Site)o).Name : o is Autodesk.Civil.DatabaseServices.Entity ? ((Autodesk.Civil.DatabaseServices.Entity)o).Name : null; }

            static string Body(IEnumerable<string> lines) { return string.Concat(lines.Select(l => "\n  " + l)) + "\nEND"; }

            // Civil objects in the order they depend on each other.
            void Civil()
            {
                var all = db.AllObjects.ToList();
                foreach (var s in all.OfType<SurfaceStyle>()) Item(s, "SURFACESTYLE " + Q(s.Name) + H(s));
                foreach (var s in all.OfType<Site>()) Item(s, "SITE " + Q(s.Name) + H(s));
                foreach (var s in all.OfType<TinSurface>())
                {
                    var bounds = s.BoundariesDefinition.Cast<SurfaceOperationAddBoundary>().SelectMany(op => op)
                        .Select(b => "BOUNDARY " + b.BoundaryType.ToString().ToLowerInvariant() + string.Concat(b.Vertices.Cast<Point3d>().Select(p => " " + F(p))));
                    Item(s, "SURFACE " + Q(s.Name) + " style=" + Q(s.StyleName) + Opts(s) + Body(Api.GetSurfacePoints(s.ObjectId).Select(F).Concat(bounds)));
                }
                foreach (var f in all.OfType<FeatureLine>())
                {
                    var site = NameOf(f.SiteId);
                    Item(f, "FEATURELINE " + Q(f.Name) + (site != null ? " site=" + Q(site) : "") + Opts(f) + Body(f.GetPoints(FeatureLinePointType.AllPoints).Cast<Point3d>().Select(F)));
                }
                foreach (var a in all.OfType<Alignment>())
                {
                    var site = NameOf(a.SiteId);
                    Item(a, "ALIGNMENT " + Q(a.Name) + (site != null ? " site=" + Q(site) : "") + " start=" + F(a.StartingStation) + Opts(a) + Body(Api.GetRoadsBody(a)));
                }
                foreach (var p in all.OfType<Profile>())
                {
                    Item(p, "PROFILE " + Q(p.Name) + " alignment=" + Q(NameOf(p.AlignmentId)) + Opts(p) + Body(Api.GetRoadsBody(p)));
                }
                foreach (var a in all.OfType<Assembly>()) Item(a, "ASSEMBLY " + Q(a.Name) + Opts(a) + Body(Api.GetRoadsBody(a)));
                foreach (var c in all.OfType<Corridor>()) Item(c, "CORRIDOR " + Q(c.Name) + Opts(c) + Body(Api.GetRoadsBody(c)));
            }
        }
    }
}
