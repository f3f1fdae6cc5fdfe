/*
 * Holds drawing helpers for plates: a rotated-dimension wrapper, a command that places a text
 * entity at a picked point, and a routine that swaps a user-folder prefix in a path for a
 * placeholder string and back.
 */
using BasePlate.Properties;
using Grand;
using Snow;
using System;
using System.Runtime.CompilerServices;

namespace BasePlate
{
	public static class ThisPlate
	{
		/// <summary>
		/// A right angle in radians, π/2.
		/// </summary>
		public const double HUDU_90 = 1.5707963267948966;

		private static DimType DimType_1;

		[MethodImpl(MethodImplOptions.NoInlining)]
		public static void DrawRotatedDim(this Geometry g, int typeid, Point2d p1, Point2d p2, Point2d p3, bool isang90)
		{
			// Only typeid 1 has a dimension type, so any other id draws nothing.
			DimType snowDimType = null;
			if (typeid == 1)
			{
				snowDimType = ThisPlate.DimType_1;
			}
			if (snowDimType != null)
			{
				// The dimension is rotated by π/2 when isang90 is set, and by 0 otherwise.
				Geometry.DrawRotatedDim(g, snowDimType, p1, p2, p3, (string)null, isang90 ? ThisPlate.HUDU_90 : 0.0);
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void Insert_DbText(object dc)
		{
			Editor editor = (Editor)dc;
			editor.ClearSeleEntityS();
			PromptPointResult snowPromptPointResult = editor.GetPoint(eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69604));
			if (snowPromptPointResult.Status == PromptStatus.OK)
			{
				// The text starts empty at the picked point, and a cancelled prompt adds nothing.
				AcText acText = new AcText("", snowPromptPointResult.Value, 200.0);
				editor.StartRecord();
				editor.AddEntity(acText, true);
				editor.Commit();
				editor.EndRecord();
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void ReplacePath(ref string txt, int id, bool isto)
		{
			// An id of 0 maps to the desktop folder and any other id to the Personal folder, each
			// with its own placeholder.
			string folder = (id == 0) ? Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) : Environment.GetFolderPath(Environment.SpecialFolder.Personal);
			string placeholder = (id == 0) ? eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69630) : eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69618);
			if (isto)
			{
				ThisPlate.ReplaceA(ref txt, placeholder, folder);
			}
			else
			{
				ThisPlate.ReplaceB(ref txt, placeholder, folder);
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ReplaceA(ref string txt, string Rep, string dir)
		{
			// Swaps dir for Rep only when txt starts with dir, compared case-sensitively character
			// by character. For example, dir C:\Users\A and txt C:\Users\A\x.dwg give Rep +
			// \x.dwg, while a shorter or different txt is left unchanged.
			if (txt.Length >= dir.Length)
			{
				for (int i = 0; i < dir.Length; i++)
				{
					if (dir[i] != txt[i])
					{
						return;
					}
				}
				txt = Rep + txt.Substring(dir.Length);
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ReplaceB(ref string txt, string Rep, string dir)
		{
			// This reverses ReplaceA, turning a leading Rep back into dir.
			if (txt.Length >= Rep.Length)
			{
				for (int i = 0; i < Rep.Length; i++)
				{
					if (txt[i] != Rep[i])
					{
						return;
					}
				}
				txt = dir + txt.Substring(Rep.Length);
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		static ThisPlate()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.UaQrs0pzXQ5FU();
			ThisPlate.DimType_1 = new DimType(1, 50, 100.0);
		}
	}
}
