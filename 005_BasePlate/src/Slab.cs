using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Linq;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// The slab tools' settings, which their ribbon items hand to SetValue. Formulas are Exp
    /// formulas of the variable each tool names (InSeat: len, the support width; hooks: 直径).
    /// </summary>
    class 板属性
    {
        /// <summary>Bottom or cover bars: the x spec, then the y spec ("C10@200 C12@150"); one serves both.</summary>
        [Category("钢筋"), DisplayName("规格间距")]
        public string JJB { get; set; } = "C10@200";

        [Category("钢筋"), DisplayName("起步距")]
        public string 起步距 { get; set; } = "50";

        [Category("钢筋"), DisplayName("字高")]
        public int 字高 { get; set; } = 300;

        [Category("钢筋"), DisplayName("原材长度")]
        public int YuanCan { get; set; } = 9000;

        /// <summary>How far a bottom bar runs past the inner face into a support; blank stops it there.</summary>
        [Category("底筋"), DisplayName("底筋锚入支座")]
        public string InSeat { get; set; } = "";

        [Category("底筋"), DisplayName("底筋编号")]
        public FuHaoList 底筋编号 { get; set; } = new FuHaoList();

        [Category("盖筋"), DisplayName("保护层")]
        public int 保护层 { get; set; } = 15;

        [Category("盖筋"), DisplayName("支座弯钩")]
        public string 支座弯钩 { get; set; } = "15*直径";

        [Category("盖筋"), DisplayName("板中弯钩")]
        public string 板中弯钩 { get; set; } = "";

        [Category("盖筋"), DisplayName("边部规则")]
        public 边部规则类型 边部规则 { get; set; }

        [Category("盖筋"), DisplayName("中部规则")]
        public 中部规则类型 中部规则 { get; set; }

        [Category("盖筋"), DisplayName("盖筋编号")]
        public FuHaoList 盖筋编号 { get; set; } = new FuHaoList();

        /// <summary>Laid on at each end of a distribution bar.</summary>
        [Category("分布筋"), DisplayName("分布筋连接")]
        public int 分布连接 { get; set; } = 150;

        /// <summary>0 搭接, 1 单面焊, 2 双面焊, 3 直接.</summary>
        [Category("接头"), DisplayName("接头类型")]
        public int JeTouType { get; set; }

        [Category("接头"), DisplayName("接头长度")]
        public string JeTouLong { get; set; } = "";

        /// <summary>
        /// What to take off length len so that it is a whole number of steps: the step is the
        /// setting 底筋取整 (i 1), 盖筋取整 (i 2) or 分布取整 (i 3) of Option's [板属性]; below 2,
        /// as when unset, nothing. Example: step 50, 3230 gives 30.
        /// </summary>
        public static double 取整(int i, double len)
        {
            int step = (int)Utility.Option["板属性", i == 1 ? "底筋取整" : i == 3 ? "分布取整" : "盖筋取整"];
            return step < 2 ? 0 : len - Math.Floor(len / step) * step;
        }

        /// <summary>What a dimension at a free edge measures a cover bar's reach from.</summary>
        public enum 边部规则类型
        {
            /// <summary>The whole bar, to its end inside the far face of the support.</summary>
            标注到支座外边,
            标注到支座边,
            标注到支座中
        }

        /// <summary>What a dimension over a middle support measures from.</summary>
        public enum 中部规则类型
        {
            标注到支座中,
            标注到支座边
        }
    }

    /// <summary>
    /// Bar numbers and what each stands for, a "number=text" line apiece: bottom bars "B1=C10@200
    /// C12@150" (x, then y), cover bars "K1=C10@200,1,1500" (spec, layout 1-3, lengths "A" or
    /// "A+B").
    /// </summary>
    class FuHaoList : List<string>
    {
        /// <summary>The text of the line whose number is the whole label txt; "" when none is.</summary>
        public string FindText(string txt)
        {
            foreach (string s in this)
            {
                int i = s.IndexOf('=');
                if (i > 0 && s.Substring(0, i).Trim() == (txt ?? "").Trim())
                    return s.Substring(i + 1).Trim();
            }
            return "";
        }
    }

    partial class FaBanLine
    {
        public FaBanLine(Point2d sp, Point2d ep, string layer, JB_ZJ jb, SteelEnd lEnd, SteelEnd rEnd)
            : base(sp.To3d(), ep.To3d())
        {
            Layer = layer;
            JB = jb;
            LEnd = lEnd;
            REnd = rEnd;
        }
    }

    static partial class DrawFaBanBoxTool
    {
        partial class FaBanBoxJig
        {
            public FaBanBoxJig(Point2d pt, Point2d[] pts)
                : base(pt.To3d())
            {
                Pts = pts;
            }
        }
    }

    /// <summary>A face of a pit, with the bar segments laid on it.</summary>
    class PuddlePlane
    {
        public List<PuddleLineData> Segments = new List<PuddleLineData>();
    }

    /// <summary>
    /// A bar segment as the grouping reads it: its main run SPt-EPt, the legs chained at each end
    /// and, per end, the end type (0 none, 2 one straight leg) with the leg's angle in degrees.
    /// </summary>
    class PuddleLine
    {
        public bool isX;
        public JB_ZJ JB;
        public string Layer;
        public byte[] Number;
        public int[] LWgType, RWgType;
        public Point3d SPt, EPt;
        public int Len;
        readonly Point3d[] sWg, eWg;

        public PuddleLine(PuddleLineData d)
        {
            isX = d.isX;
            JB = d.JB;
            Layer = d.Layer;
            Number = d.Number;
            SPt = d.SPt;
            EPt = d.EPt;
            Len = Utility.GetLen_1((EPt - SPt).Length());
            sWg = d.SWg ?? new Point3d[0];
            eWg = d.EWg ?? new Point3d[0];
            LWgType = WgType(SPt, EPt, sWg);
            RWgType = WgType(EPt, SPt, eWg);
        }

        static int[] WgType(Point3d end, Point3d other, Point3d[] legs)
        {
            if (legs.Length != 1) return new[] { 0, 0 };
            double a = Math.Acos(Math.Max(-1, Math.Min(1, (end - other).Normal() * (legs[0] - end).Normal())));
            return new[] { 2, (int)Math.Round(a * 180 / Math.PI) };
        }

        static int[] Legs(Point3d from, Point3d[] legs)
        {
            return legs.Select((p, i) => Utility.GetLen_1((p - (i == 0 ? from : legs[i - 1])).Length())).ToArray();
        }

        public int[] SLens() { return Legs(SPt, sWg); }

        public int[] ELens() { return Legs(EPt, eWg); }

        public int[] Lens() { return SLens().Concat(new[] { Len }).Concat(ELens()).ToArray(); }
    }

    partial class MForm
    {
        /// <summary>The slab tools' settings, shared by their ribbon items.</summary>
        internal static readonly 板属性 SlabSetting = new 板属性();
        static int slabHao;

        /// <summary>The next bar number of the slab tools: 1, 2, ...</summary>
        static string SlabHao()
        {
            return (++slabHao).ToString();
        }

        /// <summary>Runs a slab tool on the current drawing.</summary>
        static void Slab(SnowDraw.CommandVoid tool)
        {
            SnowDraw draw = (SnowDraw)SnowAttribute.Command("getcaddraw", null);
            if (draw != null) draw.Command(tool);
        }

        /// <summary>板上负筋: a cover bar over a support.</summary>
        internal static void ribbonButton61_Click(object sender, EventArgs e)
        {
            PingGaiJinTool.SetValue(SlabSetting, SlabHao, false);
            Slab(PingGaiJinTool.Draw);
        }

        /// <summary>板下部筋: the bottom bars of a slab, both ways.</summary>
        internal static void ribbonButton62_Click(object sender, EventArgs e)
        {
            PingBanDiJinTool_L.SetValue(SlabSetting, SlabHao);
            Slab(PingBanDiJinTool_L.Draw);
        }

        /// <summary>板钢筋: turns picked plate bars into rebar lines.</summary>
        internal static void ribbonButton63_Click(object sender, EventArgs e)
        {
            Slab(FaBanLine.__Create);
        }

        /// <summary>切板: cuts plate bars along a line.</summary>
        internal static void ribbonButton64_Click(object sender, EventArgs e)
        {
            Slab(FaBanCutting.Cutting_Line);
        }

        /// <summary>板筋: plate bars over a drawn outline, x and y by the settings' specs, the cover clear of its edges.</summary>
        internal static void ribbonButton66_Click(object sender, EventArgs e)
        {
            string s = SlabSetting.JJB;
            JB_2ZJ_JJ? x = JB_2ZJ_JJ.Extract(ref s, true), y = JB_2ZJ_JJ.Extract(ref s, true);
            if (!x.HasValue || x.Value.JJ < 50) return;
            DrawFaBanBoxTool.SetValue(x.Value, y.HasValue && y.Value.JJ >= 50 ? y.Value : x.Value, null, null, SlabSetting.保护层);
            Slab(DrawFaBanBoxTool.FaBanBox);
        }
    }
}
