/*
 * Repeatedly prompts for two points and adds a WallGrapPoint between them, built from the settings
 * stored by SetValue, which must run before Draw. Cancelling the first point ends the loop, while
 * cancelling the second only restarts it.
 */
using Grand;
using Snow;

namespace BasePlate
{
	static class DrawWallGrapPointTool
	{
		private static WallGrapControl.WallProperty Wall;

		public static void SetValue(WallGrapControl.WallProperty w)
		{
			Wall = w;
		}

		internal static void Draw(Editor t)
		{
			while (Draw2(t)) ;
		}

		private static bool Draw2(Editor t)
		{
			PromptPointResult r1 = t.GetPoint("绘制立筋");
			if (r1.Status != PromptStatus.OK)
			{
				return false;
			}
			PromptPointResult r2 = t.GetPoint("绘制立筋", r1.Value);
			if (r2.Status != PromptStatus.OK)
			{
				return true;
			}

			JB_2ZJ_JJ jb;
			uint pai;
			Wall.GetLiJin(out jb, out pai);
			
			WallGrapPoint en = new WallGrapPoint(r1.Value.To2d(), r2.Value.To2d(), jb, pai, Wall.LiQB, Wall.LijinTJE, Wall.Beizu);

			t.StartRecord();
			t.AddEntity(en, true);
			t.EndRecord();
			return true;
		}
	}
}
