/*
 * Reads a selection of support lines and rebar-label text from a slab plan and builds one X and
 * one Y top rebar line from it, then adds both to the drawing. SetValue must run first: it stores
 * the settings and numbering callback and parses the default X and Y bar specs, and Draw returns
 * at once if no X spec was parsed. The long segments are split into two perpendicular families,
 * each placed by its position along the other axis. FenXi2 turns each family into end lines,
 * support widths, a bar position and a count. FenXi5 and FenXi6 may replace the default specs with
 * specs read from the selected text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;
using Snow;

namespace BasePlate
{
	using Point = Point2d;
	using Vector = Vector2d;
	using Line = Line2d;

	static class PingBanShangXiangGaiJinTool
	{
		/// <summary>
		/// 设置，获取编号
		/// </summary>
		static Func<string> GetHao = null;
		/// <summary>
		/// Shared state written by SetValue and read by every later call.
		/// </summary>
		static 板属性 Setting = null;
		static JB_2ZJ_JJ? ZJ1 = null, ZJ2 = null;

		internal static void SetValue(板属性 st, Func<string> f)
		{
			Setting = st;
			GetHao = f;

			string s = Setting.JJB;
			// The second extraction reads s as the first call left it, and the Y spec falls back
			// to the X spec when only one is found.
			ZJ1 = JB_2ZJ_JJ.Extract(ref s, true);
			ZJ2 = JB_2ZJ_JJ.Extract(ref s, false);
			if (!ZJ2.HasValue)
				ZJ2 = ZJ1;
		}
		internal static void Draw(Editor t)
		{
			if (!ZJ1.HasValue)
				return;

			// The empty body is deliberate: each pass is one selection, and the loop ends only
			// when Draw2 sees a cancelled or failed prompt.
			do
			{

			} while (Draw2(t));
		}
		private static bool Draw2(Editor t)
		{
			var pr = t.SelectEntityS("\n选择需要识别的支座及上筋主筋：");
			if (pr.Status != PromptStatus.OK)
				return false;

			List<Entity> OS = new List<Entity>();
			FenXi(pr.Value, OS);
			// Returning true with nothing built still re-prompts the user.
			if(OS.Count==0)
				return true;

			t.StartRecord();
			t.AddEntitys(OS);
			t.EndRecord();
			return true;
		}
		private static void FenXi(Entity[] ES, List<Entity> OS)
		{
			var L1S = new List<Tuple<Point, Vector, double, Entity>>();
			var TS = new List<Tuple<double, Point, string, Entity>>();
			var PolylineS = new List<Entity>();

			foreach (var entity in ES)
			{
				if (entity is ISegment2D)
				{
					var e = (ISegment2D)entity;
					var S = e.Start;
					var E = e.End;
					// Only segments longer than 200 count as support edges; comparing squared
					// lengths avoids a square root. Item3 is a placeholder for the position filled
					// in later.
					if ((e.Start - e.End).LengthSqrd() > Math.Pow(200, 2))
						L1S.Add(new Tuple<Point, Vector, double, Entity>(S, (E - S).Normal(), 0, entity));
				}
				else if (entity is IPolyline2D)
					PolylineS.Add(entity);
				else if (entity is IText)
				{
					var e = (IText)entity;
					// Text is normalised first and kept only when it parses as a bar spec, storing
					// its angle, insertion point and text.
					var t = JB.Replace(e.Text, false);
					if (JB_2ZJ_JJ.isJB_2ZJ_JJ(t))
						TS.Add(new Tuple<double, Point, string, Entity>(e.Angle, e.Point.To2d(), t, entity));
				}
			}
			// At least two lines are needed in each direction, so fewer than four cannot succeed.
			if (L1S.Count < 4)
				return;

			var bd = L1S[0];
			// The first long segment sets the X axis, with its sign fixed by Reading(); if that
			// axis is almost vertical, the world axes are used instead.
			var XV = bd.Item2 * bd.Item2.Reading();
			var YV = XV.Rotate90();
			if (Math.Abs(new Vector(0, 1) * XV) >= 0.999)
			{
				XV = new Vector(1, 0);
				YV = new Vector(0, 1);
			}
			YV *= YV.Reading();
			// WhereAndRemove takes the X-parallel lines out of L1S, so the Y search later sees
			// only the rest.
			var LS1 = L1S.WhereAndRemove(e => Math.Abs(e.Item2 * XV) >= 0.999);
			if (LS1.Count < 2)
				return;

			// Each line's Item3 becomes its signed distance along YV from the first segment's
			// start, measured where it crosses a reference line through that start.
			var L = new Line { Point = bd.Item1, Vector = YV };
			for (int I = 0; I < LS1.Count; ++I)
			{
				bd = LS1[I];
				var P = L.IntersectPoint(new Line { Point = bd.Item1, Vector = bd.Item2 });
				var a = L.Vector * (P - L.Point);
				LS1[I] = new Tuple<Point, Vector, double, Entity>(bd.Item1, bd.Item2, a, bd.Item4);
			}
			var LS1_Y = LS1;
			LS1 = LS1.OrderBy(ks => ks.Item3).ToList();

			// After sorting, a line less than 10 from the last kept one is dropped and the index
			// is stepped back; for example, positions 0, 5 and 300 become 0 and 300.
			for (int I = 1; I < LS1.Count; ++I)
			{
				if (LS1[I].Item3 - LS1[I - 1].Item3 < 10)
					LS1.RemoveAt(I--);
			}
			if (LS1.Count < 2)
				return;

			var LS2 = L1S.WhereAndRemove(e => Math.Abs(e.Item2 * YV) >= 0.999);
			if (LS2.Count < 2)
				return;

			// The same origin is reused, now along XV, to place the Y-parallel lines.
			L.Vector = XV;
			for (int I = 0; I < LS2.Count; ++I)
			{
				bd = LS2[I];
				var P = L.IntersectPoint(new Line { Point = bd.Item1, Vector = bd.Item2 });
				var a = L.Vector * (P - L.Point);
				LS2[I] = new Tuple<Point, Vector, double, Entity>(bd.Item1, bd.Item2, a, bd.Item4);
			}
			var LS2_X = LS2;
			LS2 = LS2.OrderBy(ks => ks.Item3).ToList();

			for (int I = 1; I < LS2.Count; ++I)
			{
				if (LS2[I].Item3 - LS2[I - 1].Item3 < 10)
					LS2.RemoveAt(I--);
			}
			if (LS2.Count < 2)
				return;

			var xJ = ZJ1.Value;
			var yJ = ZJ2.Value;

			FenXi5(TS, PolylineS, XV, YV, ref xJ, ref yJ);

			double X3 = 0, X4 = 0, Y3 = 0, Y4 = 0, P2 = 0, P1 = 0;
			Line LXS2B = default(Line), LXS2E = default(Line);
			Line LYS2B = default(Line), LYS2E = default(Line);
			int XS2 = 0, YS2 = 0;
			// Each call leaves the support widths at zero on any side without a support pair, and
			// the code below relies on that zero.
			FenXi2(LS1, ref LXS2B, ref LXS2E, ref Y3, ref Y4, ref P2, ref XS2, (uint)xJ.JJ);
			FenXi2(LS2, ref LYS2B, ref LYS2E, ref X3, ref X4, ref P1, ref YS2, (uint)yJ.JJ);

			// x1y1, x2y1 and x2y2 are corners where the first and last lines of the two families
			// cross, and x1y2 starts at x1y1. Each bar is then moved across the span to the
			// position FenXi2 returned.
			Point x1y1 = LYS2B.IntersectPoint(LXS2B);
			Point x2y1 = LYS2E.IntersectPoint(LXS2B);
			Point x1y2 = x1y1;
			Point x2y2 = LYS2B.IntersectPoint(LXS2E);
			x1y1 += YV * P2;
			x2y1 += YV * P2;
			x1y2 += XV * P1;
			x2y2 += XV * P1;

			var dt = (int)Exp.Eval(Setting.板中弯钩, false, "X1Y1Y", xJ.ZJ1);
			var dm = (int)Exp.Eval(Setting.板中弯钩, false, "X2Y2Y", yJ.ZJ1);
			var dmt = (int)Exp.Eval(Setting.支座弯钩, false, "X1Y1Y", xJ.ZJ1);
			var dmm = (int)Exp.Eval(Setting.支座弯钩, false, "X2Y2Y", yJ.ZJ1);

			int DT = dmt;
			int DM = dmm;

			// A side with no support width gets the mid-slab hook length instead of the support
			// hook length.
			if (X3 == 0)
				dmt = dt;
			if (X4 == 0)
				DT = dt;
			if (Y3 == 0)
				dmm = dm;
			if (Y4 == 0)
				DM = dm;

			// Ends with no support are held back 25 from the line; ends on a support use the cover
			// from the settings.
			X3 = X3 == 0 ? 25 : Setting.保护层;
			Y3 = Y3 == 0 ? 25 : Setting.保护层;
			X4 = X4 == 0 ? 25 : Setting.保护层;
			Y4 = Y4 == 0 ? 25 : Setting.保护层;

			x1y1 += XV * X3;
			x2y1 -= XV * X4;
			x1y2 += YV * Y3;
			x2y2 -= YV * Y4;

			var lp = x2y1;
			var lv = XV;
			int le = 2;

			var len = (x2y1 - x1y1).Length();
			x2y1 = lp - lv * 板属性.取整(le, len);

			var dp = x2y2;
			var dv = YV;
			int de = 2;

			len = (x2y2 - x1y2).Length();

			x2y2 = dp - dv * 板属性.取整(de, len);

			var sl1 = new SteelLine(new SL_2JB_2ZJ(XS2, xJ), x1y1, x2y1, 0.3);
			var sl2 = new SteelLine(new SL_2JB_2ZJ(YS2, yJ), x1y2, x2y2, 0.3);

			sl1.BZstring = "X" + xJ.JJ;
			sl2.BZstring = "Y" + yJ.JJ;
			// Both bars share one number taken from GetHao.
			sl1.NumString = sl2.NumString = GetHao();
			sl1.Layer = sl2.Layer = "板-钢筋-原位识别";

			sl1.TextHeight1 = sl1.TextHeight2 = sl1.TextHeight3 = sl2.TextHeight1 = sl2.TextHeight2 = sl2.TextHeight3 = Setting.字高;

			// A hook of 20 or less leaves that end straight.
			if (dmt > 20)
				sl1.LEnd = new SteelEnd_1(dmt, 90, false);
			if (DT > 20)
				sl1.REnd = new SteelEnd_1(DT, 90, false);
			if (dmm > 20)
				sl2.LEnd = new SteelEnd_1(dmm, 90, false);
			if (DM > 20)
				sl2.REnd = new SteelEnd_1(DM, 90, false);
			sl1.JeTouJiShuan((JointType)Setting.JeTouType, Setting.JeTouLong);
			sl2.JeTouJiShuan((JointType)Setting.JeTouType, Setting.JeTouLong);

			OS.Add(sl1);
			OS.Add(sl2);
		}

		// 根据线集合，计算起点、终点的偏移距离，分布筋根数及偏移量
		private static void FenXi2(List<Tuple<Point, Vector, double, Entity>> LS, ref Line sL, ref Line eL,
			ref double sW, ref double eW, ref double Pt, ref int SL, uint jj)
		{
			// The caller has already ensured LS holds at least two lines, so index 1 and the last
			// index exist.
			sL.Point = LS[0].Item1;
			sL.Vector = LS[0].Item2;
			eL.Point = LS[LS.Count - 1].Item1;
			eL.Vector = LS[LS.Count - 1].Item2;

			// 起步距*2
			var s_l = Math.Abs((int)Exp.Eval(Setting.起步距, false, "X1Y1Y", jj)) * 2;

			// Sorted lines are read as pairs of support edges. With positions 0, 200, 3200 and
			// 3400, sW and eW are 200, Pt is (3200−200)×0.7 = 2100, and the count comes from the
			// 3000 clear span less s_l.
			if (LS.Count > 2)
			{
				if (LS.Count % 2 == 0)
				{
					sW = Math.Abs(LS[1].Item3 - LS[0].Item3);
					eW = Math.Abs(LS[LS.Count - 1].Item3 - LS[LS.Count - 2].Item3);

					if (LS.Count > 4)
						Pt = LS[LS.Count - 3].Item3 - LS[1].Item3 + (LS[LS.Count - 2].Item3 - LS[LS.Count - 3].Item3) * 0.5;
					else
						Pt = (LS[2].Item3 - LS[1].Item3) * 0.7;
					for (int I = 1; I < LS.Count - 2; I += 2)
						SL += Utility.GetSL((int)(LS[I + 1].Item3 - LS[I].Item3) - s_l, (int)jj);
				}
				else
				{
					// With an odd count, a wide first gap means the start has no support pair and
					// only eW is set. For positions 0, 3000 and 3200, eW is 200, Pt is 2100, and
					// the count comes from the 3000 span less s_l.
					if (Math.Abs(LS[1].Item3 - LS[0].Item3) >= Math.Abs(LS[2].Item3 - LS[1].Item3))
					{
						eW = Math.Abs(LS[LS.Count - 1].Item3 - LS[LS.Count - 2].Item3);
						if (LS.Count > 3)
							Pt = LS[LS.Count - 3].Item3 - LS[0].Item3 + (LS[LS.Count - 2].Item3 - LS[LS.Count - 3].Item3) * 0.5;
						else
							Pt = (LS[1].Item3 - LS[0].Item3) * 0.7;
						for (int I = 0; I < LS.Count - 2; I += 2)
							SL += Utility.GetSL((int)(LS[I + 1].Item3 - LS[I].Item3) - s_l, (int)jj);
					}
					else
					{
						// Otherwise the end has no pair; for positions 0, 200 and 3200, sW is 200.
						sW = Math.Abs(LS[1].Item3 - LS[0].Item3);
						if (LS.Count > 3)
							Pt = (LS[2].Item3 - LS[1].Item3) * 0.5;
						else
							Pt = (LS[2].Item3 - LS[1].Item3) * 0.7;
						for (int I = 1; I < LS.Count - 1; I += 2)
							SL += Utility.GetSL((int)(LS[I + 1].Item3 - LS[I].Item3) - s_l, (int)jj);
					}
				}
			}
			else
			{
				// With two lines there is no support width, and SL is assigned rather than added
				// to.
				Pt = (LS[1].Item3 - LS[0].Item3) * 0.7;
				SL = Utility.GetSL((int)(LS[1].Item3 - LS[0].Item3) - s_l, (int)jj);
			}
		}
		private static void FenXi5(List<Tuple<double, Point, string, Entity>> ts, List<Entity> PolylineS,
			Vector xV, Vector yV, ref JB_2ZJ_JJ xJ, ref JB_2ZJ_JJ yJ)
		{
			//x/y的值分别尝试提取
			// 若是干脆只有一个，则需要分析
			if (ts.Count == 0)
				return;

			// These flags record which axis already has a spec from text.
			var isX = false;
			var isY = false;
			var t = new List<Tuple<double, Point, string, Entity>>();
			for (int I = 0; I < ts.Count; ++I)
			{
				if (FenXi6(ts[I].Item3, ref xJ, ref yJ, ref isX, ref isY))
				{
					PolylineS.Add(ts[I].Item4);
					// Once both specs are found, the rest of the text is ignored.
					if (isX)
						if (isY)
							return;
				}
				else
					t.Add(ts[I]);
			}

			if (t.Count == 2)
			{
				// Texts whose angles differ by about 0 or π are treated as parallel. When they sit
				// level along YV (within 10), the one lower along XV becomes the X spec; otherwise
				// the one higher along YV does.
				if (Math.Abs(Math.Cos(t[0].Item1 - t[1].Item1)) > 0.999)
				{
					double a = yV * (t[1].Item2 - t[0].Item2);
					if (Math.Abs(a) < 10)
					{
						a = xV * (t[1].Item2 - t[0].Item2);
						if (a < 0)
						{
							xJ = new JB_2ZJ_JJ(t[1].Item3);
							yJ = new JB_2ZJ_JJ(t[0].Item3);
						}
						else
						{
							xJ = new JB_2ZJ_JJ(t[0].Item3);
							yJ = new JB_2ZJ_JJ(t[1].Item3);
						}
					}
					else
					{
						if (a > 0)
						{
							xJ = new JB_2ZJ_JJ(t[1].Item3);
							yJ = new JB_2ZJ_JJ(t[0].Item3);
						}
						else
						{
							xJ = new JB_2ZJ_JJ(t[0].Item3);
							yJ = new JB_2ZJ_JJ(t[1].Item3);
						}
					}
					PolylineS.Add(t[0].Item4);
					PolylineS.Add(t[1].Item4);
				}
				else
				{
					// For non-parallel texts, each one is assigned by the axis its reading
					// direction matches, and the first match for an axis wins.
					for (int I = 0; I < 2; ++I)
					{
						var v = new Vector(Math.Cos(t[I].Item1), Math.Sin(t[I].Item1));
						if (Math.Abs(v * xV) > 0.999)
						{
							if (!isX)
							{
								xJ = new JB_2ZJ_JJ(t[I].Item3);
								PolylineS.Add(t[I].Item4);
								isX = true;
							}
						}
						else if (Math.Abs(v * yV) > 0.999)
						{
							if (!isY)
							{
								yJ = new JB_2ZJ_JJ(t[I].Item3);
								PolylineS.Add(t[I].Item4);
								isY = true;
							}
						}
					}
				}
			}
			else if (t.Count == 1)
			{
				// A single leftover text is assigned by its direction in the same way.
				var v = new Vector(Math.Cos(t[0].Item1), Math.Sin(t[0].Item1));
				if (Math.Abs(v * xV) > 0.999)
				{
					if (!isX)
					{
						xJ = new JB_2ZJ_JJ(t[0].Item3);
						PolylineS.Add(t[0].Item4);
						isX = true;
					}
				}
				else if (Math.Abs(v * yV) > 0.999)
				{
					if (!isY)
					{
						yJ = new JB_2ZJ_JJ(t[0].Item3);
						PolylineS.Add(t[0].Item4);
						isY = true;
					}
				}
			}
		}
		private static bool FenXi6(string t, ref JB_2ZJ_JJ xJ, ref JB_2ZJ_JJ yJ, ref bool isX, ref bool isY)
		{
			// Both extractions work on the same string, the second after the first has run.
			var hx = JB_2ZJ_JJ.Extract(ref t, true);
			var hy = JB_2ZJ_JJ.Extract(ref t, false);

			if (hx.HasValue && hy.HasValue)
			{
				xJ = hx.Value;
				yJ = hy.Value;
				isX = isY = true;
			}
			else if (!hy.HasValue)
			{
				// ax checks for an "X1Y" or "X2Y" form, and ay checks for "X1" or "X2" outside
				// those forms; together they decide which axis a single extracted spec applies to.
				bool ax = t.Contains("X1Y") || t.Contains("X2Y");
				bool ay = t.Replace("X1Y", "").Contains("X1") || t.Replace("X2Y", "").Contains("X2");

				if (ax && ay)
				{
					xJ = yJ = hx.Value;
					isX = isY = true;
				}
				else if (ax)
				{
					xJ = hx.Value;
					isX = true;
				}
				else if (ay)
				{
					yJ = hx.Value;
					isY = true;
				}
				else
					return false;
			}
			return true;
		}
	}
}
