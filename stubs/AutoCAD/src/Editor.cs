// Stand-in for the AutoCAD host (not the real product): Autodesk.AutoCAD.EditorInput. Every prompt
// takes its answer from AutoCAD.Input (a queue a test fills, or a file); an empty queue cancels.
// Selection filters are evaluated against the in-memory drawing.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Input = global::AutoCAD.Input;
using Host = global::AutoCAD.Host;

namespace Autodesk.AutoCAD.EditorInput
{
    /// <summary>
    /// Every Get method except GetString goes through Ask, which writes the message and then reads
    /// replies until a keyword, an allowed empty reply or a parser-accepted value ends it. A parser
    /// that returns null makes it read again. Results that are not values are rewrapped into the
    /// typed result with a zero or default value.
    /// </summary>
    public enum PromptStatus { None = 5000, OK = 5100, Keyword = -5005, Cancel = -5002, Error = -5001, Other = 5028 }

    public class PromptResult
    {
        internal PromptResult(PromptStatus s, string text = "") { Status = s; StringResult = text; }
        public PromptStatus Status { get; internal set; }
        public string StringResult { get; internal set; }
    }
    public class PromptIntegerResult : PromptResult { internal PromptIntegerResult(PromptStatus s, int v, string k = "") : base(s, k) { Value = v; } public int Value { get; } }
    public class PromptDoubleResult : PromptResult { internal PromptDoubleResult(PromptStatus s, double v, string k = "") : base(s, k) { Value = v; } public double Value { get; } }
    public class PromptPointResult : PromptResult { internal PromptPointResult(PromptStatus s, Point3d v, string k = "") : base(s, k) { Value = v; } public Point3d Value { get; } }
    public class PromptSelectionResult : PromptResult { internal PromptSelectionResult(PromptStatus s, SelectionSet v) : base(s) { Value = v; } public SelectionSet Value { get; } }
    public class PromptEntityResult : PromptResult
    {
        internal PromptEntityResult(PromptStatus s, ObjectId id, Point3d p, string k = "") : base(s, k) { ObjectId = id; PickedPoint = p; }
        public ObjectId ObjectId { get; }
        public Point3d PickedPoint { get; }
    }

    public class KeywordCollection : IEnumerable<string>
    {
        private readonly List<string> words = new List<string>();
        public void Add(string globalName) => words.Add(globalName);
        /// <summary>
        /// localName and displayName are dropped in this stub, so a reply matches only the global
        /// name; AutoCAD matches typed input against the local name and reports the global one.
        /// </summary>
        public void Add(string globalName, string localName) => words.Add(globalName);
        public void Add(string globalName, string localName, string displayName) => words.Add(globalName);
        public string Default { get; set; } = "";
        public int Count => words.Count;
        public void Clear() => words.Clear();
        /// <summary>The keyword a reply names, by its whole name or a leading part, ignoring case.</summary>
        internal string Match(string reply) =>
            reply == "" ? null : words.FirstOrDefault(w => w.StartsWith(reply, StringComparison.OrdinalIgnoreCase));
        public IEnumerator<string> GetEnumerator() => words.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class PromptOptions
    {
        public PromptOptions(string message) { Message = message; }
        public string Message { get; set; }
        public KeywordCollection Keywords { get; } = new KeywordCollection();
        public bool AllowNone { get; set; }
    }
    public class PromptIntegerOptions : PromptOptions
    {
        public PromptIntegerOptions(string message) : base(message) { }
        public int DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public bool AllowZero { get; set; } = true;
        public bool AllowNegative { get; set; } = true;
        public int LowerLimit { get; set; } = int.MinValue;
        public int UpperLimit { get; set; } = int.MaxValue;
    }
    public class PromptDoubleOptions : PromptOptions
    {
        public PromptDoubleOptions(string message) : base(message) { }
        public double DefaultValue { get; set; }
        public bool UseDefaultValue { get; set; }
        public bool AllowZero { get; set; } = true;
        public bool AllowNegative { get; set; } = true;
    }
    public class PromptStringOptions : PromptOptions
    {
        public PromptStringOptions(string message) : base(message) { }
        public string DefaultValue { get; set; } = "";
        public bool UseDefaultValue { get; set; }
        public bool AllowSpaces { get; set; }
    }
    public class PromptKeywordOptions : PromptOptions { public PromptKeywordOptions(string message) : base(message) { } }
    public class PromptPointOptions : PromptOptions
    {
        public PromptPointOptions(string message) : base(message) { }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
    }
    public class PromptEntityOptions : PromptOptions
    {
        public PromptEntityOptions(string message) : base(message) { }
        internal List<Tuple<Type, bool>> Allowed { get; } = new List<Tuple<Type, bool>>();
        /// <summary>
        /// This stub records the class at once; AutoCAD's AddAllowedClass throws unless
        /// SetRejectMessage was called first, and this stub has no reject message at all.
        /// </summary>
        public void AddAllowedClass(Type type, bool exactMatch) => Allowed.Add(Tuple.Create(type, exactMatch));
    }
    public class PromptSelectionOptions : PromptOptions
    {
        public PromptSelectionOptions() : base("") { }
        public string MessageForAdding { get => Message; set => Message = value; }
        public bool SingleOnly { get; set; }
    }

    public class SelectedObject
    {
        internal SelectedObject(ObjectId id) { ObjectId = id; }
        public ObjectId ObjectId { get; }
    }

    public class SelectionSet : IEnumerable<SelectedObject>
    {
        private readonly List<SelectedObject> items;
        internal SelectionSet(IEnumerable<Entity> es) { items = es.Select(e => new SelectedObject(e.ObjectId)).ToList(); }
        public int Count => items.Count;
        public SelectedObject this[int i] => items[i];
        public ObjectId[] GetObjectIds() => items.Select(s => s.ObjectId).ToArray();
        public IEnumerator<SelectedObject> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>DXF groups an entity must match: type (0), text (1), block (2), style (7), layer (8),
    /// visibility (60), colour (62), extended data application (1001), joined by -4 AND/OR/XOR/NOT groups.</summary>
    public class SelectionFilter
    {
        public SelectionFilter(TypedValue[] values) { Values = values ?? new TypedValue[0]; }
        internal TypedValue[] Values { get; }

        internal bool Matches(Entity e)
        {
            int i = 0;
            return All(e, ref i, null);
        }

        /// <summary>Evaluates groups up to the end or the closing operator named by end.</summary>
        private bool All(Entity e, ref int i, string op)
        {
            var results = new List<bool>();
            while (i < Values.Length)
            {
                var v = Values[i++];
                if (v.TypeCode == -4)
                {
                    string s = Convert.ToString(v.Value).Trim().ToUpperInvariant();
                    if (s.StartsWith("<")) results.Add(All(e, ref i, s.Substring(1)));
                    else break;
                }
                else results.Add(Test(e, v));
            }
            switch (op)
            {
                case "OR": return results.Any(r => r);
                case "XOR": return results.Count(r => r) == 1;
                case "NOT": return !results.All(r => r);
                default: return results.All(r => r);
            }
        }

        private static bool Test(Entity e, TypedValue v)
        {
            string s = Convert.ToString(v.Value, CultureInfo.InvariantCulture);
            switch (v.TypeCode)
            {
                case 0: return Wild(s, Host.DxfName(e));
                case 1: return Wild(s, e is DBText t ? t.TextString : e is MText m ? m.Contents : "");
                case 2: return e is BlockReference b && Wild(s, b.Name);
                case 7: return Wild(s, e is DBText t2 ? t2.TextStyleName : e is MText m2 ? m2.TextStyleName : "");
                case 8: return Wild(s, e.Layer);
                case 60: return (e.Visible ? 0 : 1) == Convert.ToInt32(v.Value);
                case 62: return e.Color.ColorIndex == Convert.ToInt32(v.Value);
                case 1001: return e.XDataApps.Any(a => Wild(s, a));
                // Group codes not listed above let every entity pass in this stub, whereas AutoCAD
                // filters on them too.
                default: return true;
            }
        }

        /// <summary>Comma-separated patterns, * ? # @ . [..] wildcards, ~ for "not", ignoring case.</summary>
        internal static bool Wild(string patterns, string text)
        {
            foreach (var raw in patterns.Split(','))
            {
                bool not = raw.StartsWith("~");
                string p = not ? raw.Substring(1) : raw;
                var rx = new System.Text.StringBuilder("^");
                // A backquote is taken here as a literal character, while AutoCAD's wildcard
                // matching uses it to escape the next special character.
                foreach (char c in p)
                    rx.Append(c == '*' ? ".*" : c == '?' ? "." : c == '#' ? "[0-9]" : c == '@' ? "\\p{L}" : c == '.' ? "[^\\p{L}0-9]"
                        : c == '[' || c == ']' ? c.ToString() : Regex.Escape(c.ToString()));
                if (Regex.IsMatch(text ?? "", rx + "$", RegexOptions.IgnoreCase) != not) return true;
            }
            return false;
        }
    }

    public delegate void SelectionAddedEventHandler(object sender, SelectionAddedEventArgs e);
    public class SelectionAddedEventArgs : EventArgs
    {
        internal SelectionAddedEventArgs(SelectionSet added) { AddedObjects = added; }
        public SelectionSet AddedObjects { get; }
    }

    public class Editor
    {
        internal Editor(Document doc) { Document = doc; }
        public Document Document { get; }
        public Matrix3d CurrentUserCoordinateSystem { get; set; } = Matrix3d.Identity;
        public event SelectionAddedEventHandler SelectionAdded;
        /// <summary>Everything written to the command line.</summary>
        public List<string> Messages { get; } = new List<string>();
        /// <summary>What the last Regen drew, entity by entity, through the drawable overrules.</summary>
        public List<string> LastRegen { get; } = new List<string>();
        internal ObjectId[] Implied { get; private set; } = new ObjectId[0];
        private IEnumerable<Entity> Entities => Document.Database.ModelSpace;

        public void WriteMessage(string message, params object[] args) => Messages.Add(args.Length == 0 ? message : string.Format(message, args));
        public void SetImpliedSelection(ObjectId[] ids) => Implied = ids ?? new ObjectId[0];

        public void Regen()
        {
            LastRegen.Clear();
            foreach (var e in Entities)
            {
                var wd = new WorldDraw();
                var rule = Runtime.Overrule.For<DrawableOverrule>(e).FirstOrDefault();
                if (rule != null) rule.WorldDraw(e, wd); else e.DrawOwn(wd);
                LastRegen.AddRange(wd.Drawn.Select(d => $"{e.Handle} {d}"));
            }
        }

        private PromptSelectionResult Selected(IEnumerable<Entity> es)
        {
            var set = new SelectionSet(es);
            if (set.Count == 0) return new PromptSelectionResult(PromptStatus.Error, null);
            SelectionAdded?.Invoke(this, new SelectionAddedEventArgs(set));
            return new PromptSelectionResult(PromptStatus.OK, set);
        }
        public PromptSelectionResult GetSelection() => GetSelection(null, null);
        public PromptSelectionResult GetSelection(SelectionFilter filter) => GetSelection(null, filter);
        public PromptSelectionResult GetSelection(PromptSelectionOptions options) => GetSelection(options, null);
        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            var es = Input.Select(Document.Database, options?.Message);
            if (es == null) return new PromptSelectionResult(PromptStatus.Cancel, null);
            return Selected(es.Where(e => filter == null || filter.Matches(e)));
        }
        public PromptSelectionResult SelectAll() => SelectAll(null);
        public PromptSelectionResult SelectAll(SelectionFilter filter) => Selected(Entities.Where(e => filter == null || filter.Matches(e)));
        public PromptSelectionResult SelectImplied() =>
            Implied.Length == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(Implied.Select(i => (Entity)i.Object)));
        /// <summary>Entities whose extents lie inside the polygon or cross its edges.</summary>
        public PromptSelectionResult SelectCrossingPolygon(Point3dCollection polygon, SelectionFilter filter) =>
            Selected(Entities.Where(e => (filter == null || filter.Matches(e)) && Host.Crosses(polygon, e.GeometricExtents)));

        /// <summary>Takes replies until one fits; a keyword reply ends with Keyword.</summary>
        private PromptResult Ask(PromptOptions o, Func<object, PromptResult> take)
        {
            WriteMessage(o.Message);
            while (true)
            {
                object r = Input.Next(o.Message);
                if (r == null) return new PromptResult(PromptStatus.Cancel);
                if (r is string s)
                {
                    if (s == "" && o.Keywords.Default != "") return new PromptResult(PromptStatus.Keyword, o.Keywords.Default);
                    string k = o.Keywords.Match(s);
                    if (k != null) return new PromptResult(PromptStatus.Keyword, k);
                    if (s == "" && o.AllowNone) return new PromptResult(PromptStatus.None);
                }
                var res = take(r);
                if (res != null) return res;
            }
        }

        public PromptIntegerResult GetInteger(string message) => GetInteger(new PromptIntegerOptions(message));
        public PromptIntegerResult GetInteger(PromptIntegerOptions o)
        {
            var r = Ask(o, x =>
            {
                if (x as string == "" && o.UseDefaultValue) return new PromptIntegerResult(PromptStatus.OK, o.DefaultValue);
                if (!Input.Number(x, out double d) || d != Math.Floor(d)) return null;
                int n = (int)d;
                if ((n == 0 && !o.AllowZero) || (n < 0 && !o.AllowNegative) || n < o.LowerLimit || n > o.UpperLimit) return null;
                return new PromptIntegerResult(PromptStatus.OK, n);
            });
            return r as PromptIntegerResult ?? new PromptIntegerResult(r.Status, 0, r.StringResult);
        }

        public PromptDoubleResult GetDouble(string message) => GetDouble(new PromptDoubleOptions(message));
        public PromptDoubleResult GetDouble(PromptDoubleOptions o)
        {
            var r = Ask(o, x =>
            {
                if (x as string == "" && o.UseDefaultValue) return new PromptDoubleResult(PromptStatus.OK, o.DefaultValue);
                if (!Input.Number(x, out double d) || (d == 0 && !o.AllowZero) || (d < 0 && !o.AllowNegative)) return null;
                return new PromptDoubleResult(PromptStatus.OK, d);
            });
            return r as PromptDoubleResult ?? new PromptDoubleResult(r.Status, 0, r.StringResult);
        }

        public PromptResult GetString(string message) => GetString(new PromptStringOptions(message));
        public PromptResult GetString(PromptStringOptions o)
        {
            WriteMessage(o.Message);
            object x = Input.Next(o.Message);
            if (x == null) return new PromptResult(PromptStatus.Cancel);
            string s = Convert.ToString(x, CultureInfo.InvariantCulture);
            if (s == "" && o.UseDefaultValue) s = o.DefaultValue;
            if (!o.AllowSpaces && s.Contains(" ")) s = s.Substring(0, s.IndexOf(' '));
            return new PromptResult(PromptStatus.OK, s);
        }

        public PromptResult GetKeywords(string message, params string[] words)
        {
            var o = new PromptKeywordOptions(message);
            foreach (var w in words) o.Keywords.Add(w);
            return GetKeywords(o);
        }
        public PromptResult GetKeywords(PromptKeywordOptions o)
        {
            var r = Ask(o, x => null);
            if (r.Status == PromptStatus.Keyword) r.Status = PromptStatus.OK;
            return r;
        }

        public PromptPointResult GetPoint(string message) => GetPoint(new PromptPointOptions(message));
        public PromptPointResult GetPoint(PromptPointOptions o)
        {
            var r = Ask(o, x => Input.Point(x, out var p) ? new PromptPointResult(PromptStatus.OK, p) : null);
            return r as PromptPointResult ?? new PromptPointResult(r.Status, default, r.StringResult);
        }

        public PromptEntityResult GetEntity(string message) => GetEntity(new PromptEntityOptions(message));
        public PromptEntityResult GetEntity(PromptEntityOptions o)
        {
            var r = Ask(o, x =>
            {
                var e = Input.Pick(Document.Database, x, out var p);
                if (e == null) return null;
                if (o.Allowed.Count > 0 && !o.Allowed.Any(a => a.Item2 ? e.GetType() == a.Item1 : a.Item1.IsInstanceOfType(e))) return null;
                return new PromptEntityResult(PromptStatus.OK, e.ObjectId, p);
            });
            return r as PromptEntityResult ?? new PromptEntityResult(r.Status, ObjectId.Null, default, r.StringResult);
        }

        /// <summary>Samples the jig once from the input, then lets it draw.</summary>
        public PromptResult Drag(Jig jig)
        {
            var prompts = new JigPrompts(this);
            var s = jig.Sample(prompts);
            if (s == SamplerStatus.Cancel) return new PromptResult(prompts.Last?.Status ?? PromptStatus.Cancel);
            var wd = new WorldDraw();
            jig.Draw(wd);
            LastRegen.AddRange(wd.Drawn);
            return new PromptResult(prompts.Last?.Status ?? PromptStatus.OK, prompts.Last?.StringResult ?? "");
        }
    }

    [Flags]
    public enum UserInputControls { Accept3dCoordinates = 2, NullResponseAccepted = 8, NoZeroResponseAccepted = 16, AcceptOtherInputString = 0x800, NoNegativeResponseAccepted = 32, GovernedByOrthoMode = 0x100 }
    public enum CursorType { NotSpecified = 0, Crosshair = 1, RectangularCursor = 2, RubberBand = 3 }
    public enum SamplerStatus { OK = 0, NoChange = 1, Cancel = 2 }

    public class JigPromptOptions : PromptOptions
    {
        public JigPromptOptions(string message) : base(message) { }
        public UserInputControls UserInputControls { get; set; }
        public CursorType Cursor { get; set; }
    }
    public class JigPromptPointOptions : JigPromptOptions
    {
        public JigPromptPointOptions(string message) : base(message) { }
        public JigPromptPointOptions() : base("") { }
        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
    }

    public class JigPrompts
    {
        private readonly Editor editor;
        internal JigPrompts(Editor ed) { editor = ed; }
        internal PromptResult Last { get; private set; }
        public PromptPointResult AcquirePoint(JigPromptPointOptions o)
        {
            // Only the message, AllowNone, the keywords and the base point are carried over.
            // UserInputControls and Cursor are never read, so flags such as NullResponseAccepted
            // or NoZeroResponseAccepted have no effect here, unlike in an AutoCAD jig.
            var p = new PromptPointOptions(o.Message) { BasePoint = o.BasePoint, UseBasePoint = o.UseBasePoint, AllowNone = o.AllowNone };
            foreach (var k in o.Keywords) p.Keywords.Add(k);
            var r = editor.GetPoint(p);
            Last = r;
            return r;
        }
        public PromptPointResult AcquirePoint(string message) => AcquirePoint(new JigPromptPointOptions(message));
    }

    public abstract class Jig
    {
        internal abstract SamplerStatus Sample(JigPrompts prompts);
        internal abstract void Draw(WorldDraw wd);
    }

    public abstract class DrawJig : Jig
    {
        protected abstract SamplerStatus Sampler(JigPrompts prompts);
        protected abstract bool WorldDraw(WorldDraw draw);
        internal override SamplerStatus Sample(JigPrompts prompts) => Sampler(prompts);
        internal override void Draw(WorldDraw wd) => WorldDraw(wd);
    }
}
