/*
 * Three editor commands for steel lines. CuongShanJieTouTool reads joint lengths from a prompt and
 * lets the user pick steel lines. It then rebuilds each picked line's joints as consecutive
 * segments, using a joint type and overlap expression set beforehand through SetValue.
 * EntityPiPenTool uses reflection to copy a list of property values, also set through SetValue,
 * onto each selected entity, and repeats the selection until the user cancels. DaDuanGangJinTool
 * cuts the steel line under a picked point, whether the line stands alone or sits inside a
 * WallGrap. Each command snapshots entities with RevokeModify and groups its changes between
 * StartRecord and EndRecord.
 */
using System;
using System.Collections.Generic;
using Snow;
using Grand;

namespace BasePlate
{
	#region Id
	internal static class CuongShanJieTouTool
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetValue(JointType jt, string len)
		{
			JTY = jt;
			// A null len keeps the previous overlap expression, while the joint type is replaced
			// either way.
			if (len != null)
			{
				JeLen = len.Trim();
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void Draw(Editor t)
		{
			var ps = t.InputString("请选择接头连线(双击)\t接头对接长度为" + LongText + "\r\n可设置该长度(用','分割): ");
			if (ps.Status == PromptStatus.OK)
			{
				// Only an OK reply replaces the stored lengths, so they carry over to the next
				// run; InputString drops any piece below 100.
				LongText = InputString(ps.Value);
			}
			var longs = getLens(LongText);
			// getLens yields null when no piece reaches 100, so the command ends before any
			// selection is made.
			if (longs == null) return;
			var ps1 = t.SelectEntityS("请选择要牛筋切接头的连线(可点多个)\t钢筋对接长度为" + LongText, e => e is SteelLine);
			if (ps1.Status != PromptStatus.OK) return;
			t.StartRecord();
			foreach (var e in ps1.Value)
			{
				// The snapshot is taken before Fang changes the line, and it enters the undo
				// record only if Fang reports a change.
				var old = new RevokeModify(e);
				if (e is SteelLine)
				{
					var sl = (SteelLine)e;
					if (Fang(sl, longs))
						t.AddRecord(old);
				}
			}
			t.EndRecord();
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private static bool Fang(SteelLine j, int[] len)
		{
			// Returns the length for segment un: the un-th typed length, with the last one
			// repeated for later segments; YuanCai is used only when the array is null.
			Func<SteelLine, int, int> f = (e, un) =>
			{
				if (len != null)
				{
					if (len != null && un < len.Length)
						return len[un];
					return len[len.Length - 1];
				}
				return e.YuanCai;
			};
			var zj = 0;
			// With the default empty expression zj stays 0, so for Danmian, Shuangmian and Zhijie
			// Fang returns false before the line's joints are touched.
			if (JeLen != "")
				zj = (int)Exp.Eval(JeLen, false, "钢筋长", j.JBZJ.ZJ1);
			if (JTY == JointType.Danmian || JTY == JointType.Shuangmian || JTY == JointType.Zhijie)
			{
				if (zj < 50)
					return false;
			}
			else
				zj = 0;
			// Half the overlap is taken from each side of a joint; this is integer division, so 75
			// gives 37.
			var zj1 = zj / 2;
			j.DelJointAll(0);
			//确定钢筋根数
			var i = 0;
			var _v = 0d;
			var len1 = j.Length;
			do
			{
				var v = f(j, i++) - zj1;
				if (i > 1) v -= zj1;
				// Only the first segment also gives up the length of LEnd, evaluated with
				// j.JBZJ.ZJ1.
				if (i == 1 && j.LEnd != null)
					v -= j.LEnd.Length((int)j.JBZJ.ZJ1);
				j.AddJoint(new Joint(JTY, zj, v));
				_v += (int)v;
			} while (_v < len1);
			j.UpdateJoint();
			j.Created();
			return true;
		}

		/// <summary>
		/// Rebuilds the typed text, keeping only pieces whose value is 100 or more, each followed
		/// by a comma; for example "1000,50,9000" becomes "1000,9000,".
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private static string InputString(string txt)
		{
			var text = "";
			Action<string> f = te =>
			{
				var nn = (int)Text.Val(te);
				if (nn >= 100)
					text += nn + ",";
			};
			string ta;
			// The lengths are typed and kept separated by ','; each is read as a "(…)" piece.
			txt = "(" + txt.Replace(",", ")(") + ")";
			for (ta = Utility.Extract(ref txt, "(", ")"); ta != ""; ta = Utility.Extract(ref txt, "(", ")"))
			{
				f(ta);
			}
			return text;
		}

		/// <summary>
		/// Parses the stored text the same way as InputString, but returns the values of 100 or
		/// more as integers, or null when none qualify.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private static int[] getLens(string txt)
		{
			var vs = new List<int>();
			Action<string> f = te =>
			{
				var nn = (int)Text.Val(te);
				if (nn >= 100)
					vs.Add(nn);
			};
			string ta;
			// The lengths are typed and kept separated by ','; each is read as a "(…)" piece.
			txt = "(" + txt.Replace(",", ")(") + ")";
			for (ta = Utility.Extract(ref txt, "(", ")"); ta != ""; ta = Utility.Extract(ref txt, "(", ")"))
			{
				f(ta);
			}
			if (vs.Count == 0)
				return null;
			return vs.ToArray();
		}

		/// <summary>
		/// The defaults are no overlap expression and a single length of 1000.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		static CuongShanJieTouTool()
		{
			JeLen = "";
			LongText = "1000";
		}
		/// <summary>
		/// Joint type given to every joint Fang creates; it is assigned only in SetValue.
		/// </summary>
		private static JointType JTY;
		private static string JeLen;
		private static string LongText;
	}

	internal static class EntityPiPenTool
	{
		/// <summary>
		/// Each entry names a property (Item2), the exact type it must have (Item3) and the value
		/// to write (Item4).
		/// </summary>
		private static IList<Tuple<string, string, Type, Object>> VS;

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void SetValue(IList<Tuple<string, string, Type, Object>> vs)
		{
			VS = vs;
		}
		
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void Draw(Editor t)
		{
			// Draw2 returns true only when the selection is cancelled, so the command asks for a
			// new selection after each batch.
			while (!Draw2(t))
				;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private static bool Draw2(Editor t)
		{
			var ps = t.SelectEntityS("请选择要批量修改的构件：", null);
			if (ps.Status != PromptStatus.OK) return true;
			t.StartRecord();
			foreach (var e in ps.Value)
			{
				var old = new RevokeModify(e);
				// Only entities with at least one property changed are recorded and rebuilt.
				if (Fang(e))
				{
					t.AddRecord(old);
					e.Created();
				}
			}
			t.EndRecord();
			return false;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private static bool Fang(Entity e)
		{
			// With an empty list nothing changes, so no entity is recorded.
			if (VS.Count == 0)
				return false;
			bool b = false;
			for (int i = 0; i < VS.Count; i++)
			{
				var p = e.GetType().GetProperty(VS[i].Item2);
				if (p == null) continue;
				if (!p.CanWrite || !p.CanRead) continue;
				// The type must match exactly, so a property of a derived or base type is skipped.
				if (p.PropertyType != VS[i].Item3) continue;
				var ea = (EntityAttribute[])p.GetCustomAttributes(typeof(EntityAttribute), false);
				// Only the first EntityAttribute is consulted, and its Matching flag must be set.
				if (ea == null || ea.Length == 0 || !ea[0].Matching) continue;
				var v = p.GetValue(e, null);
				if (VS[i].Item3 == typeof(SteelEnd))
				{
					// SteelEnd values are compared with SteelEnd.Identical and other types with
					// Equals; an equal value is not rewritten, so b stays false for an entity that
					// already holds every value.
					if (SteelEnd.Identical((SteelEnd)VS[i].Item4, (SteelEnd)v)) continue;
				}
				else if (VS[i].Item4.Equals(v)) continue;
				p.SetValue(e, VS[i].Item4, null);
				b = true;
			}
			return b;
		}
	}

	internal static class DaDuanGangJinTool
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal static void Draw(Editor t)
		{
			var ps = t.GetPoint("请选择要切断的钢筋\t点击你自己");
			if (ps.Status != PromptStatus.OK) return;
			// The first entity found at the point decides the path: a WallGrap is asked for the
			// steel line under the point, and a plain SteelLine is cut directly.
			var vs = t.FindEntityAll(ps.Point, e => e is SteelLine || e is WallGrap);
			if (vs.Count == 0)
				return;
			if (vs[0] is WallGrap)
			{
				var w = (WallGrap)vs[0];
				var sl = w.PickSteelLine(t, ps.Value);
				if (sl != null)
				{
					// The wall, not the line, is passed as e so that the undo snapshot covers the
					// wall that owns the line.
					Fang(t, sl, ps.Value.To2d(), vs[0]);
					w.Created();
				}
			}
			else
			{
				var sl = (SteelLine)vs[0];
				Fang(t, sl, ps.Value.To2d(), sl);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private static void Fang(Editor t, SteelLine j, Point2d pf, Entity e)
		{
			var old = new RevokeModify(e);
			// DaDuan yields a second SteelLine to be added, or null, in which case nothing is
			// recorded or rebuilt.
			var sl = j.DaDuan(pf);
			if (sl != null)
			{
				t.StartRecord();
				t.AddRecord(old);
				// A standalone line's new piece goes into the drawing, while a wall's new piece
				// goes into the wall, which is then rebuilt.
				if (e is SteelLine)
				{
					t.AddEntity(sl, true);
				}
				else
				{
					var w = (WallGrap)e;
					w.AddSteelLine(sl);
					w.Created();
				}
				t.EndRecord();
				j.Created();
			}
		}
	}
	#endregion
}
