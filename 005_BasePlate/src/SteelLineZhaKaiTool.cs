/*
 * Lets the user split a steel line in two. Each pick of a steel line, or of a wall at a point,
 * makes a reversed copy that the user drags into place, and the JBZJ count SL is shared between
 * the original and the copy. Draw repeats picks until one is not accepted, and each accepted pick
 * is wrapped in one StartRecord/EndRecord span.
 */
using System;
using System.Runtime.CompilerServices;
using Snow;
using Grand;

namespace BasePlate
{
	internal static class SteelLineZhaKaiTool
	{
		private static Func<Entity, bool> entityFilter;

		/// <summary>
		/// Loops until Draw2 returns false, which happens when the selection prompt ends without an
		/// OK status.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void Draw(Editor t)
		{
			bool flag;
			do
			{
				flag = SteelLineZhaKaiTool.Draw2(t);
			}
			while (flag);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool Draw2(Editor t)
		{
			Editor editor = t;
			string prompt = eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69556);
			// The filter delegate is built on first use and kept in the static field for later
			// prompts.
			if (SteelLineZhaKaiTool.entityFilter == null)
			{
				SteelLineZhaKaiTool.entityFilter = new Func<Entity, bool>(SteelLineZhaKaiTool.IsSteelLineOrWall);
			}
			PromptEntityResult snowPromptEntityResult = editor.SelectEntity(prompt, SteelLineZhaKaiTool.entityFilter);
			if (snowPromptEntityResult.Status == PromptStatus.OK)
			{
				t.StartRecord();
				// Any accepted entity that is not a WallGrap passed the filter as a SteelLine.
				if (snowPromptEntityResult.Value is WallGrap)
				{
					SteelLineZhaKaiTool.Draw3(t, snowPromptEntityResult.Value as WallGrap, snowPromptEntityResult.Point);
				}
				else
				{
					SteelLineZhaKaiTool.Draw4(t, snowPromptEntityResult.Value as SteelLine, snowPromptEntityResult.Point);
				}
				t.EndRecord();
				return true;
			}
			return false;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void Draw3(Editor t, WallGrap Wall, Point3d pt)
		{
			SteelLine steelLine = Wall.PickSteelLine(t, pt);
			// When no steel line is found in the wall at that point, nothing changes, but the
			// record span is still opened and closed.
			if (steelLine != null)
			{
				SteelLine steelLine2 = (SteelLine)steelLine.Copy();
				steelLine2.FanXiang();
				PromptPointResult snowPromptPointResult = t.GetPoint(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69576), new CopyEntityJig(pt, new Entity[]
				{
					steelLine2
				}, 0));
				if (snowPromptPointResult.Status == PromptStatus.OK)
				{
					steelLine2.Transform(Matrax3d.CreateTranslated(snowPromptPointResult.Value - pt));
					SL_2JB_2ZJ jBZJ;
					SL_2JB_2ZJ jBZJ2;
					SteelLineZhaKaiTool.Fen(steelLine, out jBZJ, out jBZJ2);
					// The wall is recorded before its line's JBZJ changes and before the copy is
					// added to it.
					t.AddRecord(new RevokeModify(Wall));
					steelLine.JBZJ = jBZJ;
					steelLine2.JBZJ = jBZJ2;
					Wall.AddSteelLine(steelLine2);
				}
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void Draw4(Editor t, SteelLine j, Point3d pt)
		{
			SteelLine steelLine = (SteelLine)j.Copy();
			steelLine.FanXiang();
			PromptPointResult snowPromptPointResult = t.GetPoint(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69590), new CopyEntityJig(pt, new Entity[]
			{
				steelLine
			}, 0));
			if (snowPromptPointResult.Status == PromptStatus.OK)
			{
				steelLine.Transform(Matrax3d.CreateTranslated(snowPromptPointResult.Value - pt));
				SL_2JB_2ZJ jBZJ;
				SL_2JB_2ZJ jBZJ2;
				SteelLineZhaKaiTool.Fen(j, out jBZJ, out jBZJ2);
				t.AddRecord(new RevokeModify(j));
				j.JBZJ = jBZJ;
				steelLine.JBZJ = jBZJ2;
				t.AddEntity(steelLine, true);
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void Fen(SteelLine j, out SL_2JB_2ZJ j1, out SL_2JB_2ZJ j2)
		{
			j1 = j.JBZJ;
			j2 = j.JBZJ;
			// Splits SL with the larger half first: SL 5 gives num 2 and num2 3, so the original
			// keeps 3 and the copy gets 2. An SL of 0 or 1 leaves both equal to the original.
			if (j.JBZJ.SL > 1u)
			{
				int num = (int)j.JBZJ.SL / 2;
				int num2 = (int)j.JBZJ.SL - num;
				j1.SL = (uint)num2;
				j2.SL = (uint)num;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool IsSteelLineOrWall(Entity e)
		{
			return e is SteelLine || e is WallGrap;
		}
	}
}
