/*
 * Models a parametric reinforced part whose three circle centres form a triangle, and turns its
 * five lengths, bar specification, optional range-bar specification and layout mode into drawing
 * geometry, a saved record and bar schedule rows. The constructor, the layout setter, ReceiveInput
 * and ReadFiele rebuild the nested M_Data, which computes the outline, an inset cover line and all
 * bar segments from mLength and the entity's current fields. Draw and WriteSheet take their
 * segments from that cache. Draw tags each editable text with an index that ReceiveInput later
 * receives as data, so the two must agree, and WriteFiele and ReadFiele share one field order
 * behind a leading version byte.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Snow;
using Grand;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Linq;
using System.Runtime.CompilerServices;
namespace BasePlate
{
  internal class Equilateral_C : Entity
  {
    private Point2d Point;
    private string mName;
    /// <summary>
    /// Indexes match the EditText tags in Draw: 0 is the height of the lower circle centres above
    /// the bottom edge, 1 the rise to the top centre, 2 the outward extension of the sides and top,
    /// 3 the spacing of the lower centres, 4 the cover inset (BF).
    /// </summary>
    private ushort[] mLength;
    /// <summary>
    /// Main bar spec; M_Data reads SL as the bar count and JJ as the spacing, and WriteSheet reads
    /// JB and ZJ.
    /// </summary>
    private SL_JB_ZJ_JJ mJb;
    /// <summary>
    /// Optional range-bar spec; when null, M_Data builds no range bars.
    /// </summary>
    private JB_ZJ_JJ? FBJ;
    private ushort mSL;
    /// <summary>
    /// True lays bars symmetrically about the lower centres' height; false stacks them upward from
    /// the inset bottom line.
    /// </summary>
    private bool isCore;
    /// <summary>
    /// Cached geometry; it must be rebuilt after any field that M_Data reads changes.
    /// </summary>
    private M_Data mData;
    [DisplayName("布筋方式"), Category("设置")]
    public 布置方式 mCore
    {
      [MethodImpl(MethodImplOptions.NoInlining)]
      get
      {
        return isCore ? 布置方式.从桩心往两边 : 布置方式.从边往内;
      }
      [MethodImpl(MethodImplOptions.NoInlining)]
      set
      {
        isCore = value == 布置方式.从桩心往两边;
        // Rebuilt because BuJing chooses bar heights from isCore.
        mData = new M_Data(mLength, this);
      }
    }

    [DisplayName("弯钩"), Editor(typeof (WanGouEditor), typeof (UITypeEditor)), Category("设置"), EntityAttribute(Matching = true)]
    public SteelEnd Lend
    {
      [MethodImpl(MethodImplOptions.NoInlining)]
      get
      {
        return mLend;
      }
      [MethodImpl(MethodImplOptions.NoInlining)]
      set
      {
        mLend = SteelEnd.Copy(value);
      }
    }
    private SteelEnd mLend;
    [Browsable(false)]
    private UInt16 BF
    {
      [MethodImpl(MethodImplOptions.NoInlining)]
      get
      {
        return mLength[4];
      }
      [MethodImpl(MethodImplOptions.NoInlining)]
      set
      {
        mLength[4] = value;
      }
    }
    [MethodImpl(MethodImplOptions.NoInlining)]
    public Equilateral_C()
    {
      mName = "等边C型部件";
      mLength = new UInt16[5]
      {
        500,
        1500,
        450,
        1750,
        50
      };
      mJb = (SL_JB_ZJ_JJ)"1616";
      FBJ = (JB_ZJ_JJ)"14";
      mSL = 1;
      mLend = new SteelEnd_1(180, 90, true);
      // Built last because M_Data reads mJb, isCore, FBJ and BF from this instance.
      mData = new M_Data(mLength, this);
    }
    /// <summary>
    /// Draws each segment, and with du also its mirror about x = 0, because M_Data stores only the
    /// right leg's sloped bars.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    private void DrawLines(Geometry g, SegmentLine2d[] ls, bool du = false)
    {
      if (ls == null)
        return;
      for (var i = 0; i < ls.Length; i++)
      {
        var s = ls[i].StartPoint;
        var e = ls[i].EndPoint;
        g.DrawLine(s, e, 10, 10);
        if (du)
        {
          g.DrawLine(new Point2d(-s.X, s.Y), new Point2d(-e.X, e.Y), 10, 10);
        }
      }
    }
    [MethodImpl(MethodImplOptions.NoInlining)]
    public override void Draw(Geometry g)
    {
      g.PushMatrix();
      // Geometry is built around x = 0 with the bottom edge at y = 0, so this translation places
      // it at the insertion point.
      g.Translated(Point.To3d());
      //绘制顶部竖线
      g.DrawPolyline(mData.Points_2, true);
      //绘制三个圆点
      var r = (mData.Points_2[3].X - mData.Points_2[4].X) / 4;
      // r is a quarter of the flat top's width, since Points_2[4] mirrors Points_2[3].
      g.DrawCircle(mData.Points_1[0].To3d(), r);
      g.DrawCircle(mData.Points_1[1].To3d(), r);
      g.DrawCircle(mData.Points_1[2].To3d(), r);
      // Each EditText index tags the next dimension or string with the data value ReceiveInput
      // receives; these four dimensions show mLength[0] to [3], the vertical ones rotated by π/2.
      g.EditText(0);
      Geometry.DrawRotatedDim(g, "", new Point2d(mData.Points_2[2].X, mData.Points_2[1].Y), new Point2d(mData.Points_2[2].X, mData.Points_1[1].Y), new Point2d(mData.Points_2[2].X + 600, mData.Points_2[1].Y), "", 1.57079632679);
      g.EditText(1);
      Geometry.DrawRotatedDim(g, "", new Point2d(mData.Points_2[2].X, mData.Points_1[1].Y), new Point2d(mData.Points_2[2].X, mData.Points_1[2].Y), new Point2d(mData.Points_2[2].X + 600, mData.Points_2[1].Y), "", 1.57079632679);
      g.EditText(2);
      Geometry.DrawRotatedDim(g, "", new Point2d(mData.Points_2[2].X, mData.Points_1[2].Y), new Point2d(mData.Points_2[2].X, mData.Points_2[3].Y), new Point2d(mData.Points_2[2].X + 600, mData.Points_2[1].Y), "", 1.57079632679);
      g.EditText(3);
      Geometry.DrawRotatedDim(g, "", new Point2d(mData.Points_1[0].X, mData.Points_2[0].Y), new Point2d(mData.Points_1[1].X, mData.Points_2[0].Y), new Point2d(mData.Points_1[0].X, mData.Points_2[0].Y - 400), "", 0);
      // Main bars are red and range bars fuchsia; the sloped sets are drawn mirrored onto the left
      // leg.
      g.SetColor(Color.Red);
      DrawLines(g, mData.Jins_1);
      DrawLines(g, mData.Jins_2, true);
      g.SetColor(Color.Fuchsia);
      DrawLines(g, mData.Jins_3);
      DrawLines(g, mData.Jins_4, true);
      g.SetColor(Color);
      g.SetColor(Color);
      g.EditText(6);
      g.DrawString(mName, new Point3d(0, -800, 0), 300, 0.0, 0.7, 1);
      g.DrawString("级别", new Point3d(-800, -1100, 0), 200, 0.0, 0.7, 2);
      g.EditText(7);
      g.DrawString(mJb.ToString(), new Point3d(-800, -1100, 0), 200, 0.0, 0.7, 0);
      g.DrawString("口径", new Point3d(800, -1100, 0), 200, 0.0, 0.7, 2);
      g.EditText(4);
      g.DrawString(BF.ToString(), new Point3d(800, -1100, 0), 200, 0.0, 0.7, 0);

      g.DrawString("范围筋", new Point3d(-800, -1400, 0), 200, 0.0, 0.7, 2);
      // An absent range-bar spec still shows an editable, empty text.
      var t = FBJ == null ? "" : FBJ.ToString();
      g.EditText(8);
      g.DrawString(t, new Point3d(-800, -1400, 0), 200, 0.0, 0.7, 0);

      g.DrawString("数量", new Point3d(800, -1400, 0), 200, 0.0, 0.7, 2);
      g.EditText(5);
      g.DrawString(mSL.ToString(), new Point3d(800, -1400, 0), 200, 0.0, 0.7, 0);
      g.PopMatrix();
    }
    [MethodImpl(MethodImplOptions.NoInlining)]
    public override bool ReceiveInput(string txt, object data)
    {
      // data is the tag from Draw: 0–3 are lengths limited to 100..9000, 4 the cover capped at
      // 100, 5 the part count, 6 the name, 7 the bar spec, 8 the range-bar spec. A refusal returns
      // false and keeps the old value.
      int _data = (int)data;
      if (_data < 6)
      {
        int v = (int)Math.Abs(txt.Val());
        if (_data < 4)
        {
          if (v < 100 || v > 9000)
          {
            return false;
          }
        }
        if (_data == 4 && v > 100)
        {
          v = 100;
        }
        if (_data == 5)
          mSL = (UInt16)v;
        else
          mLength[_data] = (UInt16)v;
      }
      else if (_data == 6)
      {
        txt = txt.Trim();
        // A blank name is refused.
        if (txt == "")
          return false;
        mName = txt;
      }
      else if (_data == 7)
      {
        var r = SL_JB_ZJ_JJ.Create(ref txt, "钢筋");
        // Specs with zero count or zero spacing are refused; otherwise count is capped at 20 and
        // spacing at 250.
        if (!r.HasValue || r.Value.SL == 0 || r.Value.JJ == 0)
          return false;
        var dia = r.Value;
        if (dia.SL > 20)
          dia.SL = 20;
        if (dia.JJ > 250)
          dia.JJ = 250;
        mJb = (SL_JB_ZJ_JJ)dia;
      }
      else if (_data == 8)
      {
        var n = JB_ZJ_JJ.Extract(ref txt, false);
        // Text yielding no spec clears the range bars rather than being refused; spacing is capped
        // at 350.
        if (!n.HasValue)
          FBJ = null;
        else
        {
          var v = (JB_ZJ_JJ)n;
          if (v.JJ > 350)
            v.JJ = 350;
          FBJ = v;
        }
      }
      // Every accepted edit rebuilds the geometry.
      mData = new M_Data(mLength, this);
      return true;
    }
    [MethodImpl(MethodImplOptions.NoInlining)]
    public override void Transform(Matrax3d m)
    {
      Point = Point.Transform(m);
    }
    [MethodImpl(MethodImplOptions.NoInlining)]
    public override void WriteFiele(SnowFile f)
    {
      base.WriteFiele(f);
      // Version byte; ReadFiele reads the hook only when it is above 0. The field order below must
      // match ReadFiele exactly.
      f.WriteByte(1);
      f.WritePoint2d(Point);
      f.WriteText(mName);
      for (int i = 0; i < 5; i++)
        f.WriteUInt16(mLength[i]);
      mJb.Write(f);
      f.WriteUInt16(mSL);
      f.WriteBool(isCore);
      if (FBJ == null)
        f.WriteByte(0);
      else
      {
        f.WriteByte(1);
        ((JB_ZJ_JJ)FBJ).Write(f);
      }
      if (mLend != null)
      {
        f.WriteByte(1);
        mLend.WriteFiele(f);
      }
      else
        f.WriteByte(0);
    }
    [MethodImpl(MethodImplOptions.NoInlining)]
    public override void ReadFiele(SnowFile f)
    {
      base.ReadFiele(f);
      byte v = (byte)f.ReadByte();
      Point = f.ReadPoint2d();
      mName = f.ReadText();
      for (int i = 0; i < 5; i++)
        mLength[i] = f.ReadUInt16();
      mJb = SL_JB_ZJ_JJ.Read(f);
      mSL = f.ReadUInt16();
      isCore = f.ReadBool();
      if (f.ReadByte() != 0)
        FBJ = JB_ZJ_JJ.Read(f);
      else
        FBJ = null;
      // Version 0 records carry no hook, so a default is derived from the bar diameter, e.g. ZJ 16
      // gives a first argument of 160.
      if (v > 0)
      {
        mLend = f.ReadByte() != 0 ? SteelEnd.InFiele(f) : null;
      }
      else
        mLend = new SteelEnd_1(10 * (int)mJb.ZJ, 90, true);
      mData = new M_Data(mLength, this);
    }
    [MethodImpl(MethodImplOptions.NoInlining)]
    public List<object> WriteSheet()
    {
      var r = new BookOutputF();
      // E.g. mSL 3 appends "×3"; a single part keeps the plain name.
      r.Name = mName + (mSL > 1 ? "×" + mSL : "");
      int lwg = mLend == null ? 0 : mLend.GetNumber();
      string llen = mLend == null ? "" : mLend.GetLens(false);
      string rlen = mLend == null ? "" : mLend.GetLens(true);
      if (mData.Jins_1 != null)
      {
        // Lengths are rounded to the nearest 10. The leading run of bars sharing the first bar's
        // rounded length becomes one row with that count; each later bar gets its own row even if
        // it matches another. E.g. rounded 1000, 1000, 900, 900 give one row of 2 and two rows of
        // 1.
        var len = Math.Round((mData.Jins_1[0].EndPoint.X - mData.Jins_1[0].StartPoint.X) / 10);
        int n = 1;
        for (; n < mData.Jins_1.Length; n++)
        {
          var l = Math.Round((mData.Jins_1[n].EndPoint.X - mData.Jins_1[n].StartPoint.X) / 10);
          if (len != l)
            break;
        }
        r.Start();
        r.SetLwg(lwg, llen);
        r.SetRwg(lwg, rlen);
        r.AddLength((int)len * 10, 0);
        r.SetJBZJ((int)mJb.JB, mJb.ZJ);
        r.SL = n;
        r.JSL = mSL;
        r.BeiZhu = "纵筋-" + (n == 1 ? ("交底间距" + mJb.JJ) : ("分" + n + "根,间距" + mJb.JJ));
        r.End();
        for (; n < mData.Jins_1.Length; n++)
        {
          r.Start();
          r.SetLwg(lwg, llen);
          r.SetRwg(lwg, rlen);
          r.AddLength((int)(Math.Round((mData.Jins_1[n].EndPoint.X - mData.Jins_1[n].StartPoint.X) / 10) * 10), 0);
          r.SetJBZJ((int)mJb.JB, mJb.ZJ);
          r.SL = 1; r.JSL = mSL;
          r.BeiZhu = "纵筋-第" + (n + 1) + "根间距" + mJb.JJ;
          r.End();
        }
      }
      if (mData.Jins_2 != null)
      {
        // Each sloped bar exists on both legs, so every row counts 2.
        for (int k = 0; k < mData.Jins_2.Length; k++)
        {
          r.Start();
          r.SetLwg(lwg, llen);
          r.SetRwg(lwg, rlen);
          r.AddLength((int)(Math.Round((mData.Jins_2[k].EndPoint - mData.Jins_2[k].StartPoint).Length() / 10) * 10), 0);
          r.SetJBZJ((int)mJb.JB, mJb.ZJ);
          r.SL = 2; r.JSL = mSL;
          r.BeiZhu = "纵筋-第" + (k + 1) + "根间距" + mJb.JJ;
          r.End();
        }
      }
      // Range bars form one row using the first vertical bar's length, sloped ones counted twice
      // for the mirror, with no hooks. FBJ has a value here because M_Data builds these arrays
      // only when it is set.
      if (mData.Jins_3 != null && mData.Jins_4 != null)
      {
        r.Start();
        r.AddLength((int)(Math.Round((mData.Jins_3[0].EndPoint.Y - mData.Jins_3[0].StartPoint.Y) / 10) * 10), 0);
        r.SetJBZJ((int)FBJ.Value.JB, FBJ.Value.ZJ);
        r.SL = mData.Jins_3.Length + mData.Jins_4.Length * 2;
        r.JSL = mSL;
        r.BeiZhu = "范围筋-间距" + FBJ.Value.JJ;
        r.End();
      }
      return r.ToList();
    }
    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static void __DrawEquilateral_C(Editor e)
    {
      var a = new Equilateral_C();
      // The jig previews a default part while the point is picked; any status other than OK adds
      // nothing.
      var r = e.GetPoint("请指定第一个圆心的位置:", new PlaceEntityJig(a));
      if (r.Status != PromptStatus.OK)
        return;
      a.Point = r.Value.To2d();
      e.StartRecord();
      e.AddEntity(a, true);
      e.EndRecord();
    }
    public enum 布置方式
    {
      从边往内,
      从桩心往两边
    }
    private class M_Data
    {
      public Point2d[] Points_1;
      public Point2d[] Points_2;
      public SegmentLine2d[] Jins_1;
      public SegmentLine2d[] Jins_2;
      public SegmentLine2d[] Jins_3;
      public SegmentLine2d[] Jins_4;
      [MethodImpl(MethodImplOptions.NoInlining)]
      public M_Data(UInt16[] mLength, Equilateral_C e)
      {
        // Lower centres sit at (±mLength[3]/2, mLength[0]), the top one mLength[1] higher at x =
        // 0; defaults give (±875, 500) and (0, 2000).
        Points_1 = new Point2d[3];
        Points_2 = new Point2d[6];
        int sl = e.mJb.SL;
        int mJJ = e.mJb.JJ;
        var r = mLength[3] * 0.5;
        Points_1[0] = new Point2d(-r, mLength[0]);
        Points_1[1] = new Point2d(r, mLength[0]);
        Points_1[2] = new Point2d(0, Points_1[0].Y + mLength[1]);

        //右侧腿单位点
        var ledge_d = new Vector2d[3];
        // ledge_d[1] is the unit direction from the top centre down the right leg, ledge_d[2] its
        // mirror down the left leg, ledge_d[0] the x axis.
        ledge_d[0] = new Vector2d(1, 0);
        ledge_d[1] = Points_1[1] - Points_1[2];
        ledge_d[1] = ledge_d[1].Normal();
        ledge_d[2] = new Vector2d(-ledge_d[1].X, ledge_d[1].Y);
        var eg = mLength[0];
        var vectY = new Vector2d(0, -1);
        // vectLeft is perpendicular to the right leg and vectRight its mirror; offsets of eg along
        // them and down vectY set the outline's distance from the centres.
        var vectLeft = (ledge_d[1]).Rotate90();
        var vectRight = new Vector2d(-vectLeft.X, vectLeft.Y);
        Points_2 = new Point2d[] {
          Points_1[0]+vectY*eg,
        Points_1[1]+vectY*eg,
        Points_1[1]+vectLeft*eg,
        Points_1[2]+vectLeft*eg,
        Points_1[2]+vectRight*eg,
        Points_1[0]+vectRight*eg
        };
        // bLine repeats the outline with eg, the side extension and the top height all reduced by
        // BF, so it lies BF inside on every side, its bottom at y = BF.
        eg = (UInt16)(mLength[0] - mLength[4]);
        var bLine = new Point2d[] {
          Points_1[0]+vectY*eg,
        Points_1[1]+vectY*eg,
        Points_1[1]+vectLeft*eg,
        Points_1[2]+vectLeft*eg,
        Points_1[2]+vectRight*eg,
        Points_1[0]+vectRight*eg
        };
        // Bottom corners move out sideways by mLength[2], widening the base beyond the centre
        // spacing.
        Points_2[0] += new Vector2d(-mLength[2], 0);
        bLine[0] += new Vector2d(-mLength[2] + mLength[4], 0);
        Points_2[1] += new Vector2d(mLength[2], 0);
        bLine[1] += new Vector2d(mLength[2] - mLength[4], 0);
        //在水平列分仿角的点
        Points_2[2] = new Line2d(ledge_d[1], Points_2[2]).IntersectPoint(new Line2d(new Vector2d(0, 1), Points_2[1]));
        //内线
        bLine[2] = new Line2d(ledge_d[1], bLine[2]).IntersectPoint(new Line2d(new Vector2d(0, 1), bLine[1]));
        // The top is a horizontal line mLength[2] above the top centre; indexes 4 and 5 mirror 3
        // and 2 across x = 0, closing a symmetric hexagon.
        Points_2[3] = new Line2d(ledge_d[1], Points_2[3]).IntersectPoint(new Line2d(new Vector2d(1, 0), Points_1[2] + new Vector2d(0, mLength[2])));
        bLine[3] = new Line2d(ledge_d[1], bLine[3]).IntersectPoint(new Line2d(new Vector2d(1, 0), Points_1[2] + new Vector2d(0, mLength[2] - e.BF)));
        Points_2[4] = new Point2d(-Points_2[3].X, Points_2[3].Y);
        bLine[4] = new Point2d(-bLine[3].X, bLine[3].Y);
        Points_2[5] = new Point2d(-Points_2[2].X, Points_2[2].Y);
        bLine[5] = new Point2d(-bLine[2].X, bLine[2].Y);
        // Paired with d_ls, jblines[1] with a vertical gives the inner right side and jblines[2]
        // with a horizontal the inner top.
        var jblines = new Point2d[] {
          bLine[0],bLine[1],bLine[3]
        };
        var d_ls = new Vector2d[] {
            new Vector2d(0,1),new Vector2d(0,1),new Vector2d(1,0)
          };
        var buJing = BuJing(mLength, sl, mJJ, bLine[0].Y, e.isCore);
        // An empty height list leaves every bar array null, which Draw and WriteSheet skip.
        if (buJing.Count == 0)
          return;
        var yc = 0.0;
        Jins_1 = new SegmentLine2d[buJing.Count];
        var yvx = bLine[2].Y;
        for (int i = 0; i < buJing.Count; i++)
        {
          yc = buJing[i];
          Point2d ss = new Point2d(bLine[0].X, yc);
          Point2d se = new Point2d(bLine[1].X, yc);
          // Above bLine[2], where the inner side turns into the sloped leg, bar ends move onto the
          // inner legs.
          if (yc > yvx)
          {
            ss = new Line2d(ledge_d[0], ss).IntersectPoint(new Line2d(ledge_d[2], bLine[5]));
            se = new Line2d(ledge_d[0], se).IntersectPoint(new Line2d(ledge_d[1], bLine[2]));
          }
          Jins_1[i] = new SegmentLine2d(ss, se);
        }
        //=================分割线的下斜线的斜线延长线和文字线对比看哪条长度更大
        vectLeft = vectLeft.R();
        // t1 and t2 are scalars along vectLeft from the outer leg corners to inner corners; they
        // decide whether a sloped bar ends on the vertical side or the bottom, and on the top or
        // the left leg.
        var t1 = vectLeft * (bLine[1] - Points_2[2]);
        var t2 = vectLeft * (bLine[4] - Points_2[3]);
        var pt = bLine[2];
        Jins_2 = new SegmentLine2d[buJing.Count];
        yc = 0.0;
        for (int y = 0; y < buJing.Count; y++)
        {
          yc = buJing[y];
          // The heights from BuJing are reused as offsets along vectLeft from Points_2[2], so each
          // sloped bar runs parallel to the right leg.
          pt = Points_2[2] + vectLeft * yc;
          var pe = yc <= t1 ? new Line2d(ledge_d[1], pt).IntersectPoint(new Line2d(d_ls[1], jblines[1]))
            : new Line2d(ledge_d[1], pt).IntersectPoint(new Line2d(ledge_d[0], bLine[1]));
          var p2 = yc <= t2 ? new Line2d(ledge_d[1], pt).IntersectPoint(new Line2d(d_ls[2], jblines[2]))
            : new Line2d(ledge_d[1], pt).IntersectPoint(new Line2d(ledge_d[2], bLine[4]));
          Jins_2[y] = new SegmentLine2d(pe, p2);
        }
        if (e.FBJ == null)
          return;

        //找范围筋
        if (Jins_1 == null || (Jins_1.Length < 2 && Jins_2 == null || Jins_2.Length < 2))
          return;
        // Range bars gather around the crossing of the highest horizontal bar with the last sloped
        // bar.
        var fw1 = Jins_1.Last();
        //在纵筋和斜筋的最大交点上绘制范围筋
        var fanweis_ps = fw1.IntersectPoint(Jins_2.Last());
        if (fanweis_ps == null)
          return;
        int co = e.FBJ.Value.JJ;
        // Spacings across twice the crossing's x are truncated, then rounded up when the remainder
        // exceeds 0.3: x 700 and spacing 150 give 9.33, so 10 spacings and 11 bars.
        double lincar = fanweis_ps[0].X * 2;
        double temp = lincar / co;    //预备范围筋根数
        double temp_count = Math.Truncate(temp);//根数

        temp = temp - temp_count;
        if (temp > 0.3)
          temp_count++;
        int fwC = (int)temp_count;//范围筋根数
        if (fwC < 0)
          return;
        // Jins_1 is symmetric about x = 0, so stepping back half the span centres the bars: 10
        // spacings of 150 run from -750 to +750, 9 start at -675.
        var txet_x = Jins_1[0].MidPoint.X;
        // Vertical range bars reach 25 past the lowest and highest horizontal bars.
        var fw_y = Jins_1[0].StartPoint.Y - 25;
        var fw_fh = Jins_1.Last().StartPoint.Y + 25;
        if (fwC % 2 > 0)
          txet_x -= co / 2.0;
        txet_x -= co * (fwC / 2);
        Jins_3 = new SegmentLine2d[fwC + 1];
        Jins_3[0] = new SegmentLine2d(new Point2d(txet_x, fw_y), new Point2d(txet_x, fw_fh));
        for (int y = 0; y < fwC; y++)
        {
          txet_x += co;
          Jins_3[y + 1] = new SegmentLine2d(new Point2d(txet_x, fw_y), new Point2d(txet_x, fw_fh));
        }
        var l2 = Jins_2.Last();
        var l2_s = l2.StartPoint;
        var l2_e = l2.EndPoint;
        var nl = new SegmentLine2d(new Point2d(-l2_s.X, l2_s.Y), new Point2d(-l2_e.X, l2_e.Y));
        // ymax is where the last sloped bar meets its mirror; sloped range bars fill the distance
        // from the crossing to it.
        var ymax = Jins_2.Last().IntersectPoint(nl);
        if (ymax == null)
          return;
        lincar = (fanweis_ps[0] - ymax[0]).Length();
        temp = lincar / co;    //预备范围筋根数
        temp_count = Math.Truncate(temp);//根数

        temp = temp - temp_count;
        // When rounded up, temp becomes the shortfall; the first bar then shifts back half of temp
        // times the spacing, e.g. 6.67 spacings give 7 and a shift of 0.33 × spacing / 2.
        if (temp > 0.3)
        {
          temp_count++;
          temp = 1 - temp;
        }
        fwC = (int)temp_count;//范围筋根数
        if (fwC < 0)
          return;
        // Bar length is the first sloped bar's end measured along vectLeft from the last one's
        // start, less 25; each bar starts 25 along vectLeft from its base.
        var lens = vectLeft * (Jins_2[0].EndPoint - l2_s) - 25;
        var fdxl = ledge_d[1].R();
        fanweis_ps[0] -= fdxl * (temp * co * 0.5);
        l2_s = fanweis_ps[0] + vectLeft * 25;
        l2_e = fanweis_ps[0] + vectLeft * lens;
        Jins_4 = new SegmentLine2d[fwC + 1];
        Jins_4[0] = new SegmentLine2d(l2_s, l2_e);
        for (int y = 0; y < fwC; y++)
        {
          l2_s += fdxl * co;
          l2_e += fdxl * co;
          Jins_4[y + 1] = new SegmentLine2d(l2_s, l2_e);
        }
      }

      [MethodImpl(MethodImplOptions.NoInlining)]
      private List<double> BuJing(UInt16[] mLength, int sl, int mJJ, double bty, bool isCore)
      {
        // Returns ascending heights, at most sl. Core mode centres them on the lower centres: odd
        // sl puts one there, even starts half a spacing off. Going down stops at BF, adding a bar
        // at BF when the gap is under half a spacing; going up stops past the top centre. E.g. sl
        // 3, spacing 200, centre 500, BF 50 gives 300, 500, 700.
        List<double> buJing = new List<double>();
        if (isCore)
        {
          var sc2 = sl % 2;
          var asc = 0.0;
          var sl2 = sl / 2;
          var pt = Points_1[0].Y;
          if (sc2 > 0)
          {
            buJing.Add(pt);
            pt -= mJJ;
          }
          else
          {
            pt -= mJJ * 0.5;
          }

          for (var y = 0; y < sl2; y++)
          {
            if (pt < mLength[4])
            {
              asc = mLength[4] - pt;
              if (asc / mJJ < 0.5)
              {
                buJing.Add(mLength[4]);
              }
              break;
            }
            else
            {
              buJing.Add(pt);
              pt -= mJJ;
            }
          }
          // Reversed so downward heights come out ascending before upward ones are appended.
          buJing.Reverse();
          pt = Points_1[0].Y + (sc2 > 0 ? mJJ : mJJ * 0.5);
          for (var y = 0; y < sl2; y++)
          {
            if (pt > Points_1[2].Y)
            {
              break;
            }
            buJing.Add(pt);
            pt += mJJ;
          }
        }
        else
        {
          // Starts at the inner bottom line and steps up, stopping after sl bars or once the next
          // height passes the top centre.
          var pt = bty;
          for (var y = 0; y < sl; y++)
          {
            buJing.Add(pt);
            pt += mJJ;
            if (pt > Points_1[2].Y)
              break;
          }
        }
        return buJing;
      }
    }
  }
}
