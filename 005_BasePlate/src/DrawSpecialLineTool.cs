/*
 * Builds a SpecialLine across picked reference segments: Draw collects two or more segments plus
 * two points, and FenXi sorts the segments by where they cross a line through the midpoint of
 * those points, then picks the boundary pair. The static fields are settings copied onto each new
 * SpecialLine, with GetHao supplying its number string when set.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;

using Snow;
using Grand;


namespace BasePlate
{
	static class DrawSpecialLineTool
	{
		internal static Func<string> GetHao = null;

		internal static JB_2ZJ_JJ JBZJ = JB_2ZJ_JJ.C10;
		internal static uint QiBu = 50;
		internal static SteelEnd LEnd = null, REnd = null;
		internal static string ShenRu = "d";

		internal static void Draw(Editor t)
		{
			var r1 = t.SelectEntityS("选择辅助参照线", (Entity e) => e is ISegment2D);
			if (r1.Status != PromptStatus.OK || r1.Value.Length < 2)
				return;

			var type = t.GetPoint("指定偏移侧方向");
			if (type.Status != PromptStatus.OK)
				return;

			var sp = t.GetPoint("选择起点", type.Value);
			if (sp.Status != PromptStatus.OK)
				return;

			// Points under 10 apart stop here; FenXi also returns null under 100.
			if ((type.Value - sp.Value).Length() < 10)
				return;

			SpecialLine obj = FenXi(r1.Value, type.Value.To2d(), sp.Value.To2d());

			if (obj != null) {
				t.StartRecord();
				t.AddEntity(obj);
				t.EndRecord();
			}
		}

		static SpecialLine FenXi(Entity[] es, Point2d sp, Point2d ep)
		{
			var v = ep - sp;

			if (v.Length() < 100)
				return null;

			v = v.Normal();
			var r = v.Rotate90();

			List<Line2d> ls = new List<Line2d>();

			foreach (var e in es) {
				Point2d s = new Point2d(), d = new Point2d();

				if (e is ISegment2D) {
					var se = e as ISegment2D;
					s = se.Start;
					d = se.End;
				}

				var l = new Line2d(s, d);

				// Keeps segments whose |cos| with r is under 0.984, which excludes those nearly
				// parallel to r; such segments have no usable crossing with l2.
				if (Math.Abs(l.Vector * r) < 0.984)
					ls.Add(l);
			}

			if (ls.Count < 2)
				return null;

			var mp = new SegmentLine2d(sp, ep).MidPoint;
			var l2 = new Line2d(mp, r);

			List<Tuple<double, Line2d>> ps = new List<Tuple<double, Line2d>>();

			for (int i = 0; i < ls.Count; i++) {
				var l = ls[i];

				var p = l.IntersectPoint(l2);
				// dd is the signed distance from the midpoint along r, and each line's anchor
				// moves to its crossing so later distances use these points.
				var dd = r * (p - mp);
				l.Point = p;
				ps.Add(new Tuple<double, Line2d>(dd, l));
			}

			var lr = ps.OrderBy((Tuple<double, Line2d> t) => t.Item1).ToList();

			// A close run keeps its first entry: positions 0, 5, 12 become 0, 12, because 5 is
			// within 10 of 0 and 12 is then compared with 0.
			for (int i = 1; i < lr.Count; i++) {
				if (Math.Abs(lr[i].Item1 - lr[i - 1].Item1) < 10) {
					lr.RemoveAt(i);     // 认为在同一个位置上
					i--;
				}
			}

			if (lr.Count < 2)
				return null;

			if (Geometry.Reading(r) == 1) {
				lr.Reverse();
				r = r.R();
			}

			Func<Line2d, Line2d, int> panduan = (Line2d la, Line2d lb) =>
			{
				var va = la.Vector.Rotate90();
				var d = Math.Abs(va * (lb.Point - la.Point));

				// Evaluates ShenRu with d bound to the perpendicular gap and turns the result into
				// a ratio; with the default "d" the ratio is 1, so the result is the distance
				// between the anchors, truncated to int.
				var ks = Exp.Eval(ShenRu, false, new object[] { "d", d });
				ks /= d;

				d = (la.Point - lb.Point).Length() * ks;

				return (int)d;
			};

			SpecialLine res = null;
			int linVal = 0, rinVal = 0;

			if (lr.Count == 2)      // 框的两条边偏制
				res = new SpecialLine(JBZJ, lr[0].Item2, lr[1].Item2, sp, ep);

			else if (lr.Count == 3) {
				// An outer line nearly parallel to the middle one becomes an inner value, and the
				// SpecialLine spans the other two; if neither is parallel, res stays null.
				bool b1 = Math.Abs(lr[0].Item2.Vector * lr[1].Item2.Vector) > 0.999;
				bool b2 = Math.Abs(lr[1].Item2.Vector * lr[2].Item2.Vector) > 0.999;

				if (b1 && b2) {
					// 如果有两边平齐则偏移向长边方向
					var dd = lr[0].Item2.Point - lr[1].Item2.Point;

					var d1 = dd.Length();
					var d2 = (lr[1].Item2.Point - lr[2].Item2.Point).Length();

					if (d1 < d2) // 偏移向远边
						b1 = false;
					else
						b2 = false;
				}

				if (b1) {
					res = new SpecialLine(JBZJ, lr[1].Item2, lr[2].Item2, sp, ep);
					linVal = panduan(lr[0].Item2, lr[1].Item2);
				}

				if (b2) {
					res = new SpecialLine(JBZJ, lr[0].Item2, lr[1].Item2, sp, ep);
					rinVal = panduan(lr[1].Item2, lr[2].Item2);
				}

			}

			else {
				bool b1 = Math.Abs(lr[0].Item2.Vector * lr[1].Item2.Vector) > 0.999;
				bool b2 = Math.Abs(lr[lr.Count - 1].Item2.Vector * lr[lr.Count - 2].Item2.Vector) > 0.999;

				Line2d l1, l3;

				// With four or more lines, each end steps in one line when its outermost pair is
				// parallel.
				if (b1) {
					l1 = lr[1].Item2;
					linVal = panduan(lr[0].Item2, lr[1].Item2);
				}
				else
					l1 = lr[0].Item2;

				if (b2) {
					l3 = lr[lr.Count - 2].Item2;
					rinVal = panduan(lr[lr.Count - 2].Item2, lr[lr.Count - 1].Item2);
				}
				else
					l3 = lr[lr.Count - 1].Item2;

				res = new SpecialLine(JBZJ, l1, l3, sp, ep);
			}

			if (res != null) {
				res.LinVal = linVal;
				res.RinVal = rinVal;
				res.QbLong = (int)QiBu;
				if (GetHao != null)
					res.NumString = GetHao();
				res.LEnd = LEnd;
				res.REnd = REnd;
			}

			return res;
		}
	}
}
