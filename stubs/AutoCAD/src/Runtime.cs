// Stand-in for the AutoCAD host (not the real product): Autodesk.AutoCAD.Runtime, Colors and
// GraphicsInterface as the plug-in calls them. Overrules are kept in a registry that the stand-in's
// own drawing consults (WorldDraw on Regen, Explode, DeepClone); WorldDraw geometry is recorded.
using System;
using System.Collections.Generic;
using System.Drawing;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.Runtime
{
    public class DisposableWrapper : IDisposable
    {
        public bool IsDisposed { get; private set; }
        public void Dispose() { IsDisposed = true; }
    }

    public class RXObject : DisposableWrapper
    {
        private static readonly Dictionary<Type, RXClass> classes = new Dictionary<Type, RXClass>();
        public static RXClass GetClass(Type t)
        {
            if (!classes.TryGetValue(t, out var c)) classes[t] = c = new RXClass(t);
            return c;
        }
    }

    public class RXClass : RXObject
    {
        internal RXClass(Type t) { Type = t; }
        internal Type Type { get; }
        public string Name => global::AutoCAD.Host.ClassName(Type);
    }

    public class Overrule : RXObject
    {
        private static readonly List<KeyValuePair<Type, Overrule>> rules = new List<KeyValuePair<Type, Overrule>>();
        public static bool Overruling { get; set; }
        public static void AddOverrule(RXClass target, Overrule overrule, bool addAtHead)
        {
            var p = new KeyValuePair<Type, Overrule>(target.Type, overrule);
            if (addAtHead) rules.Insert(0, p); else rules.Add(p);
        }
        /// <summary>Whether the overrule takes this object; the default takes every object of its class.</summary>
        public virtual bool IsApplicable(RXObject overruledSubject) => true;
        /// <summary>The overrules of kind T that apply to o, when overruling is on, in the order added.</summary>
        internal static IEnumerable<T> For<T>(object o) where T : Overrule
        {
            if (!Overruling) yield break;
            foreach (var p in rules.ToArray())
                if (p.Value is T t && p.Key.IsInstanceOfType(o) && (!(o is RXObject x) || t.IsApplicable(x))) yield return t;
        }
    }

    [Flags]
    public enum CommandFlags { Modal = 0, Transparent = 1, UsePickSet = 2, Redraw = 4, NoHistory = 8, Session = 0x200000 }

    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public class CommandMethodAttribute : Attribute
    {
        public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
        public CommandMethodAttribute(string globalName, CommandFlags flags) : this(globalName) { Flags = flags; }
        public string GlobalName { get; }
        public CommandFlags Flags { get; }
    }

    public interface IExtensionApplication
    {
        void Initialize();
        void Terminate();
    }

    public enum ErrorStatus { OK = 0, InvalidInput, NotApplicable, KeyNotFound, WasErased, NotOpenForWrite, UserBreak }

    public class Exception : System.Exception
    {
        public Exception(ErrorStatus status) : base(status.ToString()) { ErrorStatus = status; }
        public Exception(ErrorStatus status, string message) : base(message) { ErrorStatus = status; }
        public ErrorStatus ErrorStatus { get; }
    }
}

namespace Autodesk.AutoCAD.Colors
{
    public enum ColorMethod { ByLayer = 192, ByBlock = 193, ByColor = 194, ByAci = 195, Foreground = 197, None = 200 }

    public class Color
    {
        private Color(ColorMethod m, short index, System.Drawing.Color rgb) { ColorMethod = m; ColorIndex = index; rgbValue = rgb; }
        private readonly System.Drawing.Color rgbValue;
        public ColorMethod ColorMethod { get; }
        /// <summary>The index: 0 by block, 256 by layer, 1–255 a palette colour.</summary>
        public short ColorIndex { get; }
        public bool IsByLayer => ColorMethod == ColorMethod.ByLayer;
        public bool IsByBlock => ColorMethod == ColorMethod.ByBlock;
        public bool IsByColor => ColorMethod == ColorMethod.ByColor;
        public byte Red => ColorValue.R;
        public byte Green => ColorValue.G;
        public byte Blue => ColorValue.B;
        public System.Drawing.Color ColorValue => ColorMethod == ColorMethod.ByColor ? rgbValue : Palette(ColorIndex);

        public static Color FromColorIndex(ColorMethod m, short index)
        {
            if (m == ColorMethod.ByAci && index == 256) m = ColorMethod.ByLayer;
            if (m == ColorMethod.ByAci && index == 0) m = ColorMethod.ByBlock;
            return new Color(m, m == ColorMethod.ByLayer ? (short)256 : m == ColorMethod.ByBlock ? (short)0 : index, default);
        }
        public static Color FromRgb(byte r, byte g, byte b) => new Color(ColorMethod.ByColor, -1, System.Drawing.Color.FromArgb(r, g, b));
        public override string ToString() => IsByColor ? $"{Red},{Green},{Blue}" : IsByLayer ? "BYLAYER" : IsByBlock ? "BYBLOCK" : ColorIndex.ToString();

        /// <summary>
        /// The 256-entry palette: 1–9 fixed, 10–249 a hue wheel in 24 steps of 15° with five shades
        /// (each full and half-saturated), 250–255 greys.
        /// </summary>
        public static System.Drawing.Color Palette(int i)
        {
            int[] basic = { 0xFFFFFF, 0xFF0000, 0xFFFF00, 0x00FF00, 0x00FFFF, 0x0000FF, 0xFF00FF, 0xFFFFFF, 0x808080, 0xC0C0C0 };
            if (i < 0 || i > 255) return System.Drawing.Color.White;
            if (i < 10) return System.Drawing.Color.FromArgb(basic[i] | unchecked((int)0xFF000000));
            if (i >= 250) { int g = 84 + (i - 250) * 34; if (i == 255) g = 255; return System.Drawing.Color.FromArgb(g, g, g); }
            double hue = (i / 10 - 1) * 15.0;
            double v = new[] { 255, 165, 127, 76, 38 }[(i % 10) / 2];
            double lo = (i % 2 == 1) ? v / 2 : 0;
            double f = (hue % 60) / 60, up = lo + (v - lo) * f, down = v - (v - lo) * f;
            double r, gr, b;
            switch ((int)(hue / 60))
            {
                case 0: r = v; gr = up; b = lo; break;
                case 1: r = down; gr = v; b = lo; break;
                case 2: r = lo; gr = v; b = up; break;
                case 3: r = lo; gr = down; b = v; break;
                case 4: r = up; gr = lo; b = v; break;
                default: r = v; gr = lo; b = down; break;
            }
            return System.Drawing.Color.FromArgb((int)r, (int)gr, (int)b);
        }
    }
}

namespace Autodesk.AutoCAD.GraphicsInterface
{
    using Autodesk.AutoCAD.Runtime;

    public class Drawable : RXObject
    {
    }

    public class DrawableOverrule : Overrule
    {
        /// <summary>The default draws the entity's own geometry.</summary>
        public virtual bool WorldDraw(Drawable drawable, WorldDraw wd)
        {
            if (drawable is Entity e) e.DrawOwn(wd);
            return true;
        }
    }

    public class SubEntityTraits
    {
        public short Color { get; set; } = 256;
    }

    /// <summary>Records what is drawn, one line of text per call.</summary>
    public class WorldGeometry
    {
        private readonly WorldDraw owner;
        internal WorldGeometry(WorldDraw wd) { owner = wd; }
        public bool WorldLine(Point3d a, Point3d b) => owner.Record($"line {a}-{b}");
        public bool Polyline(DatabaseServices.Polyline p, int from, int count)
        {
            var s = new List<string>();
            for (int i = from; i < from + count + 1 && i < p.NumberOfVertices; i++) s.Add(p.GetPoint2dAt(i).ToString());
            return owner.Record("polyline " + string.Join(" ", s));
        }
        public bool Polyline(Point3dCollection pts, Vector3d normal, IntPtr marker) => owner.Record("polyline " + string.Join(" ", pts));
        public bool Circle(Point3d c, double r, Vector3d normal) => owner.Record($"circle {c} r={r}");
        public bool Text(Point3d p, Vector3d normal, Vector3d direction, string text, bool raw, TextStyle style) =>
            owner.Record($"text \"{text}\" at {p} dir=({direction.X},{direction.Y}) h={style?.TextSize}");
        public bool Text(Point3d p, Vector3d normal, Vector3d direction, double height, double width, double oblique, string text) =>
            owner.Record($"text \"{text}\" at {p} dir=({direction.X},{direction.Y}) h={height}");
    }

    public class WorldDraw
    {
        public WorldDraw() { Geometry = new WorldGeometry(this); }
        public WorldGeometry Geometry { get; }
        public SubEntityTraits SubEntityTraits { get; } = new SubEntityTraits();
        public List<string> Drawn { get; } = new List<string>();
        internal bool Record(string s) { Drawn.Add($"[{SubEntityTraits.Color}] {s}"); return true; }
    }

    public class TextStyle : IDisposable
    {
        public double TextSize { get; set; } = 1;
        public string FileName { get; set; } = "txt.shx";
        public string BigFontFileName { get; set; } = "";
        public double XScale { get; set; } = 1;
        /// <summary>A box of 0.7 text heights a character (a full one for wide CJK glyphs).</summary>
        public Extents2d ExtentsBox(string text, bool ignoreLength, bool raw, WorldDraw wd)
        {
            double w = 0;
            foreach (char ch in text ?? "") w += ch > 0x2E80 ? 1.0 : 0.7;
            return new Extents2d(0, 0, w * TextSize * XScale, TextSize);
        }
        public void Dispose() { }
    }
}
