// Stand-in for Civil 3D's Assembly and Subassembly (Autodesk.Civil.DatabaseServices). A subassembly is defined in
// the drawing by points (offset, elevation relative to where it attaches, codes), links between two of its points and
// shapes made of its links; it attaches to the assembly's baseline point or to a point of an earlier subassembly.
// Offsets are signed as given (negative = left); Side is a label.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public enum SubassemblySideType { None = 0, Left = 1, Right = 2 }

    public class Assembly : Entity
    {
        internal readonly List<ObjectId> subs = new List<ObjectId>();
        internal IEnumerable<Subassembly> Subassemblies => subs.Select(i => (Subassembly)i.Database.GetObjectByHandle(i.Handle.Value)).Where(s => s != null && !s.IsErased);
        public override string Describe() => "\"" + Name + "\" subassemblies " + string.Join(", ", Subassemblies.Select(s => s.Name));
    }

    public class Subassembly : Entity
    {
        internal class PointDef { public double Offset, Elevation; public string[] Codes; }
        internal class LinkDef { public int From, To; public string[] Codes; }
        internal class ShapeDef { public int[] Links; public string[] Codes; }
        internal readonly List<PointDef> points = new List<PointDef>();
        internal readonly List<LinkDef> links = new List<LinkDef>();
        internal readonly List<ShapeDef> shapes = new List<ShapeDef>();
        internal Subassembly AttachSub;
        internal int AttachPoint = -1;

        public SubassemblySideType Side { get; internal set; }
        public bool HasSide => Side != SubassemblySideType.None;

        // Offset and elevation of the attachment point relative to the assembly's baseline point.
        internal void Origin(out double offset, out double elevation)
        {
            offset = 0; elevation = 0;
            if (AttachSub == null) return;
            AttachSub.Origin(out double o, out double e);
            var p = AttachSub.points[AttachPoint];
            offset = o + p.Offset; elevation = e + p.Elevation;
        }

        public override string Describe() =>
            "\"" + Name + "\" side " + Side + " points " + points.Count + " links " + links.Count + " shapes " + shapes.Count;

        internal static string Num(double v) => v.ToString("0.######", CultureInfo.InvariantCulture);
    }
}
