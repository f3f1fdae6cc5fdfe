/*
 * Holds the dimension style settings and the abstract Monitor sink that figures draw themselves
 * through; concrete monitors decide whether a call renders, measures or snaps. DimRotated builds a
 * rotated linear dimension entirely from Monitor calls, so the same code serves every monitor. It
 * places both measured points on the dimension line through pt, then draws the dimension line, the
 * two extension lines, the arrows the style chooses, and finally the text. It switches colour per
 * part with SetColor and restores the saved colour by writing mColor directly.
 */
namespace Forming
{
    using System;
    using System.Collections.Generic;

    /// <summary>定义一个<c>DimensionStyle</c>类</summary>
    public class DimensionStyle
    {
        /// <summary>缺省设置</summary>
        public static DimensionStyle DimStyle = new DimensionStyle();
        /// <summary>比例因子</summary>
        public double ScaleFactor = 1.0;
        /// <summary>标注线的颜色</summary>
        public System.Drawing.Color DimensionLineColor;
        /// <summary>延伸线的颜色</summary>
        public System.Drawing.Color ExtensionLineColor;
        /// <summary>文字颜色</summary>
        public System.Drawing.Color TextColor;
        /// <summary>文字高度</summary>
        public float TextHeight = 200;
        /// <summary>标注箭头（线）类型</summary>
        public ArrowType ArrowType = ArrowType.ArrowArchTick;
        /// <summary>箭头长度</summary>
        public float ArrowSize = 100;

        /// <summary>起点偏移距离</summary>
        public float StartOff = 100;
        /// <summary>文字偏移线的距离</summary>
        public float TextOff = 30;
        /// <summary>边长</summary>
        public float BorderLen = 100;
        /// <summary>线段伸出长度</summary>
        public float LineLen = 100;
        /// <summary>文本比例</summary>
        public float XScale = 0.7f;

        /// <summary>绘制箭头</summary>
        public void DrawArrow()
        {
        }
    }

    /// <summary>定义显示类</summary>
    public abstract class Monitor
    {
        /// <summary>显示的颜色</summary>
        protected System.Drawing.Color mColor = System.Drawing.Color.White;
        /// <summary>标志 bit0: 绘制状态(2:1时，ctagent)； bit1: 查找状态</summary>
        protected UInt32 m_mod = 0;
        /// <summary>设置显示颜色</summary>
        /// <param name="color">颜色</param>
        public abstract void SetColor(System.Drawing.Color color);
        /// <summary>设置编辑的字符串，如“层1线”</summary>
        public abstract void SetEdit(string v);
        /// <summary>绘制直线段</summary>
        /// <param name="x1"> (x1,y1)为一个端点</param>
        /// <param name="x2"> (x2,y2)为另一个端点</param>
        public abstract void DrawLine(float x1, float y1, float x2, float y2);
        public abstract void DrawLine(Pointf sp, Pointf ep);
        /// <summary>绘制文本</summary>
        /// <param name="text">文本串</param>
        /// <param name="pt">文本串放置的位置，</param>
        /// <param name="size">文字的大小</param>
        /// <param name="angle">文本串的旋转角</param>
        /// <param name="alignment">对齐方式(1中1 2中2 4右1 8右2)</param>
        /// <param name="xscale">水平比例因子</param>
        public abstract void DrawText(string text, Pointf pt, float size, float angle = 0, int alignment = 0, float xscale = 1);
        /// <summary>绘制折线</summary>
        public abstract void DrawPolyline(IList<VertexF> pts, float w, bool closed);
        /// <summary>绘制折线</summary>
        public abstract void DrawPolyline(IList<Pointf> pts, float w, bool closed);
        /// <summary>绘制圆弧</summary>
        public abstract void DrawArc(Arcf arc);
        /// <summary>
        /// An arc given by its endpoints and a bulge; the monitors here build an Arcf from these
        /// three values.
        /// </summary>
        public abstract void DrawArc(Pointf sp, Pointf ep, float bulge);
        /// <summary>绘制填充圆</summary>
        /// <param name="pt">圆心</param>
        /// <param name="r">半径</param>
        public abstract void FillCircle(Pointf pt, float r);
        /// <summary>绘制覆盖</summary>
        public abstract void Around(IList<VertexF> pts, int swg, int ewg, float r, float w);
        /// <summary>绘制路径</summary>
        internal abstract void DrawPath(System.Drawing.Drawing2D.GraphicsPath path);

        /// <summary>得到显示区域</summary>
        public Boundf ViewBound { get { return viewBound; } }

        /// <summary>
        /// Backing field for ViewBound. It is internal, so code in this assembly can assign it
        /// while others only read it through the property.
        /// </summary>
        internal Boundf viewBound;    // 显示范围

        /// <summary>设置 bit0: 绘制状态(2:1时，ctagent)； bit1: 查找状态</summary>
        public void SetMode(uint v) { m_mod ^= v; }

        /// <summary>得到 bit0: 绘制状态(2:1时，ctagent)； bit1: 查找状态</summary>
        public uint GetMode(uint v) { return m_mod & v; }

        /// <summary>基于旋转的标注</summary>
        /// <param name="g">绘图对象</param>
        /// <param name="typ">标注样式对象</param>
        /// <param name="v">旋转方向向量</param>
        /// <param name="spt">起点坐标</param>
        /// <param name="ept">终点坐标</param>
        /// <param name="pt">标注基点</param>
        /// <param name="text">文字，为null则自动计算标注长度</param>
        public static void DimRotated(Monitor g, DimensionStyle typ, Vectorf v,
            Pointf spt, Pointf ept,
            Pointf pt, string text)
        {
            if (typ == null) typ = DimensionStyle.DimStyle;
            // d0 and d1 are the scalar products of v with the offsets of spt and ept from pt,
            // which puts pt0 and pt1 on the dimension line through pt. With v = (1,0), pt =
            // (0,50), spt = (0,0) and ept = (100,0): d0 = 0, d1 = 100, pt0 = (0,50), pt1 =
            // (100,50).
            float d0 = v * (spt - pt);
            float d1 = v * (ept - pt);

            Pointf pt0 = pt + v * d0;
            Pointf pt1 = pt + v * d1;

            // Saved so each part can fall back to it and so it can be restored at the end.
            System.Drawing.Color color0 = g.mColor;		// 保存颜色

            // A style colour whose ToArgb() is 0 counts as unset, and the monitor's colour at
            // entry is used instead.
            g.SetColor(typ.DimensionLineColor.ToArgb() != 0 ? typ.DimensionLineColor : color0);
            // The dimension line runs LineLen past both projected points along v.
            g.DrawLine(pt0 - v * typ.LineLen, pt1 + v * typ.LineLen);
            g.SetColor(typ.ExtensionLineColor.ToArgb() != 0 ? typ.ExtensionLineColor : color0);

            // 绘制第一个延伸线
            Vectorf vv = v.R90;
            // vv is v turned by R90, reversed when v % (spt - pt) is negative, so its side depends
            // on where spt lies relative to pt. The extension line starts StartOff back from spt
            // along vv.
            if (v % (spt - pt) < 0) vv = -vv;
            Pointf xpt = spt - vv * typ.StartOff;				// 第一个点
            // If that start lies behind pt0 along vv (a negative product), it is clamped to pt0.
            // The line always ends BorderLen past pt0 in the -vv direction.
            if (vv * (xpt - pt0) < 0) xpt = pt0;
            g.DrawLine(xpt, pt0 - vv * typ.BorderLen);

            // 绘制第二个延伸线
            vv = v.R90;
            // Same construction for ept and pt1. vv is recomputed from R90 because the first side
            // test may have flipped it.
            if (v % (ept - pt) < 0) vv = -vv;
            xpt = ept - vv * typ.StartOff;				// 第一个点
            if (vv * (xpt - pt1) < 0) xpt = pt1;
            g.DrawLine(xpt, pt1 - vv * typ.BorderLen);
            // Written straight to the field rather than through SetColor, so the concrete monitor
            // is not told of the change.
            g.mColor = color0;		// 恢复颜色

            /* 绘制第一个箭头 */
            if (typ.ArrowType == ArrowType.ArrowArchTick)
            {
                // Each end gets its arrow pointing outward: -v at pt0 and v at pt1. An ArrowType
                // matching none of the three branches gets no arrows.
                ArrowArchTick(g, typ, -v, pt0);
                ArrowArchTick(g, typ, v, pt1);
            }
            else if (typ.ArrowType == ArrowType.ArrowDatumFilled)
            {
                ArrowDatumFilled(g, typ, -v, pt0);
                ArrowDatumFilled(g, typ, v, pt1);
            }
            else if (typ.ArrowType == ArrowType.ArrowClosedBlank)
            {
                ArrowClosedBlank(g, typ, -v, pt0);
                ArrowClosedBlank(g, typ, v, pt1);
            }

            // The default text is the projected length rounded by Math.Round, which rounds halves
            // to even: 12.5 gives "12" and 13.5 gives "14".
            float length = (pt1 - pt0).Length();
            // p is the midpoint of pt0 and pt1 on the dimension line.
            Pointf p = pt + v * ((d0 + d1) * 0.5f);

            if (text == null || text == "")
            {
                int ilength = (int)Math.Round(length);
                text = ilength.ToString();
            }
            // When Vectorf.Reading(v) returns -1, v is reversed. That changes both the text angle
            // and the side that R90 puts the text on.
            if (Vectorf.Reading(v) == -1) v = -v;
            g.SetColor(typ.TextColor.ToArgb() != 0 ? typ.TextColor : color0);
            // The text sits TextOff off the line at p, using the style's XScale and alignment 1,
            // which BoundsMonitor lays out centred horizontally on the anchor.
            g.DrawText(text, p + v.R90 * typ.TextOff, typ.TextHeight, v.Angle(), 1, typ.XScale);
            g.mColor = color0;		// 恢复颜色, 解决双色标注问题
        }

        // 绘制箭头。ArrowArchTick绘制斜批线式样
        static void ArrowArchTick(Monitor g, DimensionStyle typ, Vectorf v, Pointf pt)
        {
            // The tick runs diagonally through pt along v + v.R90. For a unit v its half-length is
            // 0.75 * ArrowSize * √2, about 106 for the default 100. It is drawn as an open
            // two-point polyline of width ArrowSize / 2.
            v = (v + v.R90) * typ.ArrowSize * 0.75f;
            Pointf[] pts = new Pointf[2] {pt + v, pt - v };
            g.DrawPolyline(pts, typ.ArrowSize / 2, false);
        }

        // 绘制箭头。ArrowDatumFilled绘制空心基准三角式样
        static void ArrowDatumFilled(Monitor g, DimensionStyle typ, Vectorf v, Pointf pt)
        {
            Pointf p = pt - v * typ.ArrowSize;
            v = v.R90;
            float w = typ.ArrowSize * 0.25f;
            Pointf p1 = p + v * w;
            Pointf p2 = p - v * w;
        }

        // 绘制箭头。ArrowClosedBlank绘制实心闭合空心式样
        static void ArrowClosedBlank(Monitor g, DimensionStyle typ, Vectorf v, Pointf pt)
        {
            // A triangle with its tip at pt, its base centre ArrowSize back along v and a
            // half-base of 0.25 * ArrowSize across it. For a unit v the default 100 gives a base
            // 50 wide, drawn as a closed polyline.
            Pointf p = pt - v * typ.ArrowSize;
            v = v.R90;
            float w = typ.ArrowSize * 0.25f;
            Pointf[] p1 = new Pointf[3] { pt, p + v * w, p - v * w };
            g.DrawPolyline(p1, 1, true);
        }
    }
}
