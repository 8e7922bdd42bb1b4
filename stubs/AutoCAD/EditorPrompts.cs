// Stand-in for AutoCAD's Autodesk.AutoCAD.EditorInput prompt options, prompt results and jigs.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public enum PromptStatus { None = 5000, OK = 5100, Keyword = -5005, Cancel = -5002, Error = -5001 }

    public enum SamplerStatus { OK = 0, NoChange = 1, Cancel = 2 }

    /// <summary>
    /// Only three of the library's input-control flags are defined.
    /// </summary>
    [Flags]
    public enum UserInputControls { Accept3dCoordinates = 128, NoNegativeResponseAccepted = 64, NullResponseAccepted = 1 }

    public class Keyword
    {
        internal Keyword(string globalName, string localName) { GlobalName = globalName; LocalName = localName; }
        public string GlobalName { get; }
        public string LocalName { get; }
    }

    public class KeywordCollection : IEnumerable<Keyword>
    {
        private readonly List<Keyword> list = new List<Keyword>();
        public void Add(string globalName, string localName) => list.Add(new Keyword(globalName, localName));
        public int Count => list.Count;
        // An answer matches a keyword when it equals it or abbreviates it (case-insensitive); returns the global name.
        internal string Match(string text) => list.FirstOrDefault(k =>
            k.GlobalName.StartsWith(text, StringComparison.OrdinalIgnoreCase) || k.LocalName.StartsWith(text, StringComparison.OrdinalIgnoreCase))?.GlobalName;
        public override string ToString() => string.Join("/", list.Select(k => k.LocalName));
        public IEnumerator<Keyword> GetEnumerator() => list.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class PromptOptions
    {
        protected PromptOptions(string message) { Message = message; }
        public string Message { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AppendKeywordsToMessage { get; set; } = true;
        internal string FullMessage => (Message ?? "") + (AppendKeywordsToMessage && Keywords.Count > 0 ? " [" + Keywords + "]" : "");
    }

    public abstract class PromptEditorOptions : PromptOptions
    {
        protected PromptEditorOptions(string message) : base(message) { }
        public bool AllowNone { get; set; }
    }

    public abstract class PromptCornerOptions : PromptEditorOptions
    {
        protected PromptCornerOptions(string message) : base(message) { }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
    }

    public class PromptPointOptions : PromptCornerOptions
    {
        public PromptPointOptions(string message) : base(message) { }
    }

    public abstract class PromptNumericalOptions : PromptEditorOptions
    {
        protected PromptNumericalOptions(string message) : base(message) { }
        public bool AllowNegative { get; set; } = true;
        public bool AllowZero { get; set; } = true;
        public bool UseDefaultValue { get; set; }
    }

    public class PromptAngleOptions : PromptNumericalOptions
    {
        public PromptAngleOptions(string message) : base(message) { }
        public double DefaultValue { get; set; }
    }

    public class PromptEntityOptions : PromptEditorOptions
    {
        private readonly List<(Type type, bool exact)> allowed = new List<(Type, bool)>();
        public PromptEntityOptions(string message) : base(message) { }
        public string RejectMessage { get; private set; }
        public void SetRejectMessage(string message) => RejectMessage = message;
        public void AddAllowedClass(Type type, bool exactMatch)
        {
            if (RejectMessage == null) throw new InvalidOperationException("SetRejectMessage must be called before AddAllowedClass");
            allowed.Add((type, exactMatch));
        }
        internal bool IsAllowed(Type t) => allowed.Count == 0 || allowed.Any(a => a.exact ? a.type == t : a.type.IsAssignableFrom(t));
    }

    public class PromptResult
    {
        internal PromptResult(PromptStatus status, string stringResult) { Status = status; StringResult = stringResult; }
        public PromptStatus Status { get; }
        public string StringResult { get; }
        public override string ToString() => "(" + Status + "," + StringResult + ")";
    }

    public class PromptPointResult : PromptResult
    {
        internal PromptPointResult(PromptStatus status, string s, Point3d value) : base(status, s) { Value = value; }
        public Point3d Value { get; }
    }

    public class PromptDoubleResult : PromptResult
    {
        internal PromptDoubleResult(PromptStatus status, string s, double value) : base(status, s) { Value = value; }
        public double Value { get; }
    }

    public class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus status, string s, ObjectId id, Point3d picked) : base(status, s) { ObjectId = id; PickedPoint = picked; }
        public ObjectId ObjectId { get; }
        public Point3d PickedPoint { get; }
    }

    public class PromptSelectionResult : PromptResult
    {
        internal PromptSelectionResult(PromptStatus status, SelectionSet value) : base(status, null) { Value = value; }
        public SelectionSet Value { get; }
    }

    public abstract class JigPromptOptions : PromptOptions
    {
        protected JigPromptOptions(string message) : base(message) { }
        public UserInputControls UserInputControls { get; set; }
    }

    public class JigPromptPointOptions : JigPromptOptions
    {
        public JigPromptPointOptions() : base(null) { }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
    }

    public class JigPrompts
    {
        private readonly Editor ed;
        internal JigPrompts(Editor ed) { this.ed = ed; }
        internal PromptStatus Status = PromptStatus.Error;
        internal string Text;
        public PromptPointResult AcquirePoint(JigPromptPointOptions options)
        {
            // UserInputControls is not copied into these options, so flags such as
            // NullResponseAccepted or Accept3dCoordinates change nothing about the answers
            // accepted here, while the library applies them to the input.
            var o = new PromptPointOptions(options.Message) { BasePoint = options.BasePoint, UseBasePoint = options.UseBasePoint, AppendKeywordsToMessage = options.AppendKeywordsToMessage };
            foreach (var k in options.Keywords) o.Keywords.Add(k.GlobalName, k.LocalName);
            var r = ed.GetPoint(o);
            Status = r.Status;
            Text = r.StringResult;
            return r;
        }
    }

    public abstract class Jig
    {
        protected abstract SamplerStatus Sampler(JigPrompts prompts);
        internal SamplerStatus DoSample(JigPrompts prompts) => Sampler(prompts);
        internal virtual void DoUpdate() { }
    }

    public abstract class EntityJig : Jig
    {
        protected EntityJig(Entity entity) { Entity = entity; }
        protected Entity Entity { get; }
        protected abstract bool Update();
        internal override void DoUpdate() => Update();
    }
}
