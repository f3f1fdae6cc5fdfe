// Stand-in for the AutoCAD host (not the real product): the ActiveX application object that
// late-bound callers reach by visible member names (ProgId AutoCAD.Application). There is no COM
// here: callers get it from Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, or
// make one with new AutoCAD.Application(); every one shows the same drawing. A cancelled prompt
// throws, as the ActiveX prompts do.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.DatabaseServices;
using ToCAD;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace AutoCAD
{
    [ProgId("AutoCAD.Application")]
    public class Application
    {
        private static readonly AcadMenu menuGroups = new AcadMenu("MenuGroups") { Items = { new AcadMenu("ACAD") } };
        internal static readonly AcadMenu Bar = new AcadMenu("MenuBar");
        public string Name => "AutoCAD";
        /// <summary>
        /// Setting Visible or WindowState here only stores the value; in AutoCAD it shows, hides or
        /// resizes the application window.
        /// </summary>
        public bool Visible { get; set; } = true;
        public int WindowState { get; set; }
        public AcadDocument ActiveDocument => new AcadDocument();
        public AcadMenu MenuGroups => menuGroups;
        public AcadMenu MenuBar => Bar;
    }

    public class AcadDocument
    {
        public string Name => Host.Document.Name;
        public AcadLayers Layers => new AcadLayers();
        public AcadTextStyles TextStyles => new AcadTextStyles();
        public AcadSelectionSets SelectionSets => new AcadSelectionSets();
        public ToCAD.SelectionSet ActiveSelectionSet => AcadSelectionSets.Sets.LastOrDefault() ?? new ToCAD.SelectionSet();
        public AcadUtility Utility => new AcadUtility();
        public ToCAD.Layer ActiveLayer { get => Layers[Host.Database.Clayer]; set => ToCAD.Document.ActiveLayer(value.Name); }
        public ToCAD.TextStyle ActiveTextStyle { get => TextStyles[((TextStyleTableRecord)Host.Database.Textstyle.Object)?.Name ?? "Standard"]; set => ToCAD.Document.ActiveTextStyle(value.Name); }
        public object GetVariable(string name) => Host.Variable(name);
        /// <summary>Runs a plug-in command; anything else is only logged.</summary>
        public void SendCommand(string command) => Host.Document.SendStringToExecute(command, true, false, false);
    }

    public class AcadLayers
    {
        public int Count => ToCAD.Layers.Count;
        public ToCAD.Layer this[object index] => index is string s ? ToCAD.Layers.get_Item(s) : ToCAD.Layers.get_Item(Convert.ToInt32(index));
        public ToCAD.Layer Add(string name) => ToCAD.Layers.Add(name);
    }

    public class AcadTextStyles
    {
        private static List<TextStyleTableRecord> All => Host.Database.TextStyles.Records<TextStyleTableRecord>().ToList();
        public int Count => All.Count;
        public ToCAD.TextStyle this[object index] => new ToCAD.TextStyle(index is string s
            ? (TextStyleTableRecord)Host.Database.TextStyles[s].Object : All[Convert.ToInt32(index)]);
        public ToCAD.TextStyle Add(string name) => ToCAD.TextStyle.Add(name);
    }

    /// <summary>The document's named selection sets.</summary>
    public class AcadSelectionSets
    {
        internal static readonly List<ToCAD.SelectionSet> Sets = new List<ToCAD.SelectionSet>();
        internal static void Remove(ToCAD.SelectionSet s) => Sets.Remove(s);
        public int Count => Sets.Count;
        public ToCAD.SelectionSet this[object index] => index is string s ? Sets.First(x => x.Name == s) : Sets[Convert.ToInt32(index)];
        /// <summary>A new empty set; a name already in use fails.</summary>
        public ToCAD.SelectionSet Add(string name)
        {
            if (Sets.Any(x => x.Name == name)) throw new COMException("Duplicate record name");
            var set = new ToCAD.SelectionSet(name);
            Sets.Add(set);
            return set;
        }
    }

    public class AcadUtility
    {
        private static object Need(object x) => x ?? throw new COMException("User input is cancelled");
        /// <summary>
        /// The point argument is ignored here; in AutoCAD it is a base point from which a
        /// rubber-band line follows the cursor.
        /// </summary>
        public object GetPoint(object point = null, object prompt = null) => Need(ToCAD.Utility.GetPoint(prompt as string));
        public void GetEntity(out object entity, out object pickedPoint, object prompt = null)
        {
            var e = Input.Pick(Host.Database, Input.Next(prompt as string), out var p);
            entity = Need(e == null ? null : new ToCAD.Entity(e));
            pickedPoint = p.ToArray();
        }
        public int GetInteger(object prompt = null) => Input.Number(Need(Input.Next(prompt as string)), out double d) ? (int)d : throw new COMException("Invalid input");
        /// <summary>
        /// hasSpaces is ignored here; in AutoCAD, when it is false, a space ends the input just as
        /// Enter does.
        /// </summary>
        public string GetString(object hasSpaces, object prompt = null) => Convert.ToString(Need(Input.Next(prompt as string)));
        public double AngleFromXAxis(object a, object b) => ToCAD.Utility.AngleFromXAxis((double[])a, (double[])b);
    }

    /// <summary>
    /// A menu group, popup menu, menu item, toolbar or toolbar button (one shape serves them all):
    /// items are kept in order so that what a plug-in added can be read back.
    /// </summary>
    public class AcadMenu
    {
        public AcadMenu(string name) { Name = name; }
        internal List<AcadMenu> Items { get; } = new List<AcadMenu>();
        private AcadMenu menus, toolbars;
        public string Name { get; set; }
        public string Label { get => Name; set => Name = value; }
        public string Macro { get; set; } = "";
        public string HelpString { get; set; } = "";
        public bool Visible { get; set; }
        public int Left { get; set; }
        public int Top { get; set; }
        public int DockStatus { get; private set; } = -1;
        public string[] Bitmaps { get; private set; }
        public int Count => Items.Count;
        public AcadMenu this[object index] => index is string s ? Items.First(m => m.Name == s) : Items[Convert.ToInt32(index)];
        public AcadMenu Menus => menus ?? (menus = new AcadMenu("Menus"));
        public AcadMenu Toolbars => toolbars ?? (toolbars = new AcadMenu("Toolbars"));

        /// <summary>Inserts at a numeric index; any other index (such as "") adds at the end.</summary>
        private AcadMenu Insert(object index, AcadMenu m)
        {
            int i = index is string s && !int.TryParse(s, out _) ? Items.Count : Convert.ToInt32(index);
            Items.Insert(Math.Max(0, Math.Min(Items.Count, i)), m);
            return m;
        }
        public AcadMenu Add(string name) => Insert(Items.Count, new AcadMenu(name));
        public AcadMenu AddMenuItem(object index, string label, string macro) => Insert(index, new AcadMenu(label) { Macro = macro });
        public AcadMenu AddSubMenu(object index, string label) => Insert(index, new AcadMenu(label));
        public AcadMenu AddToolbarButton(object index, string name, string helpString, string macro) => Insert(index, new AcadMenu(name) { HelpString = helpString, Macro = macro });
        public void SetBitmaps(string small, string large) => Bitmaps = new[] { small, large };
        public void Dock(int side) => DockStatus = side;
        public void InsertInMenuBar(object index) => Application.Bar.Insert(index, this);
        /// <summary>
        /// Delete does nothing in this stub, so the item stays in its parent's list; in AutoCAD it
        /// removes the menu item or toolbar.
        /// </summary>
        public void Delete() { }
        public override string ToString() => Name;
    }
}
