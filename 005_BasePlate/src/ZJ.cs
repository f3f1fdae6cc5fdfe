/*
 * Three helpers: ZJ stores a diameter as an integer byte plus a tenths byte, written as two bytes;
 * EntityOff offsets one segment toward a picked side and reuses the last distance;
 * ClipboardEntityTool moves entities so their bounding box starts at the origin, previews copies
 * at the cursor and adds them on left click.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Snow;
using Grand;

namespace BasePlate
{
	/// <summary>	
	/// 直径值类型
	/// </summary>
	struct ZJ
	{
		byte V1, V2;

		ZJ(int v1, int v2)
		{
			V1 = (byte)v1;
			V2 = (byte)v2;
		}

		public ZJ(string v)
		{
			V1 = V2 = 0;
			if (string.IsNullOrWhiteSpace(v))
				return;

			v = v.TrimStart();

			// len is -1 before the point, 0 after it and 1 after the tenths digit; a second
			// decimal digit or any non-digit ends parsing, so "12.75" gives 12 and 7.
			int v1 = 0, v2 = 0, len = -1;
			char ch;
			for (int i = 0; i < v.Length; i++) {
				ch = v[i];

				if (ch > '/' && ch < ':') {
					if (len == -1)
						v1 = v1 * 10 + (ch - '0');

					else {
						if (len > 0)
							break;
						v2 = ch - '0';
						len++;
					}
				}

				else if (ch == '.' && len == -1)
					len = 0;

				else
					break;
			}

			// A zero integer part leaves both bytes 0, and integer parts over 50 become 50.
			if (v1 > 0) {
				if (v1 > 50)
					v1 = 50;
				V1 = (byte)v1;
				V2 = (byte)v2;
			}
		}

		public ZJ(float z)
		{
			// Truncates, not rounds: 12.5f gives 12 and 5, with no cap at 50.
			decimal d = (decimal)z;
			decimal x = Math.Truncate(d);
			d -= x;
			d *= 10;

			V1 = (byte)(int)x;

			x = Math.Truncate(d);
			V2 = (byte)(int)x;
		}

		public static implicit operator ZJ(string v) { return new ZJ(v); }

		public static implicit operator float(ZJ z) { return z.V1 + z.V2 / 10f; }

		public static implicit operator ZJ(float z) { return new ZJ(z); }

		public override string ToString()
		{
			return V2 == 0 ? V1.ToString() : V1.ToString() + "." + V2.ToString();
		}

		public static bool operator ==(ZJ j1, ZJ j2) { return j1.V1 == j2.V1 && j1.V2 == j2.V2; }

		public static bool operator !=(ZJ j1, ZJ j2) { return j1.V1 != j2.V1 || j1.V2 != j2.V2; }

		/// <summary>
		/// The float is first truncated to one decimal, so 12.56f equals 12.5.
		/// </summary>
		public static bool operator ==(ZJ j1, float j2) { return new ZJ(j2) == j1; }

		public static bool operator !=(ZJ j1, float j2) { return new ZJ(j2) != j1; }

		public override bool Equals(object obj)
		{
			if (!(obj is ZJ))
				return false;
			ZJ z = (ZJ)obj;
			return z == this;
		}

		public override int GetHashCode() { return base.GetHashCode(); }

		public void Write(SnowFile f)
		{
			f.WriteByte(V1);
			f.WriteByte(V2);
		}

		/// <summary>
		/// C# evaluates arguments left to right, so the bytes are read in the order Write stored
		/// them.
		/// </summary>
		public static ZJ Read(SnowFile f) { return new ZJ(f.ReadByte(), f.ReadByte()); }

		public bool isZero { get { return V1 == 0; } }
	}

	static class EntityOffTool
	{
		static double OFF_VALUE = 200;

		internal static void EntityOff(Editor t)
		{
			double ofV = OFF_VALUE;
			var pis = t.InputString("\n指定偏移量：直接回车采用上次偏移值(" + OFF_VALUE + ") 或");
			if (pis.Status == PromptStatus.OK)
				ofV = pis.Value.Val();
			if (Math.Abs(ofV) == 0)
				return;


			var res = t.SelectEntity(@"		选择偏移对象：", (Entity u) => u is ISegment2D);
			if (res.Status != PromptStatus.OK)
				return;

			var fumS = t.GetPoint("选择偏离侧点");
			if (fumS.Status != PromptStatus.OK)
				return;

			var nf = OFFV(res.Value, fumS.Value.To2d(), ofV);
			if (nf == null)
				return;
			// The remembered distance changes only after OFFV returns an entity, which needs a
			// distance above 10.
			OFF_VALUE = ofV;
			t.StartRecord();
			t.AddEntity(nf);
			t.EndRecord();
		}

		static Entity OFFV(Entity Obj, Point2d fp, double of)
		{
			if (Obj == null || of <= 10)
				return null;

			if (Obj is ISegment2D) {
				var seg = Obj as ISegment2D;
				var sp = seg.Start;
				var ep = seg.End;

				var vec = ep - sp;
				var off = vec % (fp - sp);     // 要判断fp是在sp，ep的左侧还是右侧

				// The sign chooses which perpendicular to use; a point on the segment's line gives
				// 0 and no result.
				if (off == 0)
					return null;

				vec = vec.Normal().Rotate90();

				if (off < 0)
					vec = vec.R();
				vec *= of;

				Entity res = Obj.Copy();
				ISegment2D c = (ISegment2D)res;

				c.Start = sp + vec;
				c.End = ep + vec;

				return res;
			}
			return null;
		}
	}

	class ClipboardEntityTool : ToolBase
	{
		List<Entity> ES = new List<Entity>();

		public ClipboardEntityTool(List<Entity> es)
		{
			ES = es;
			// 将整体移到左下角
			Point3d p1 = new Point3d(), p2 = new Point3d();
			SnowDraw.GetListBoundingBox(es, ref p1, ref p2);

			// Changes the passed entities so that the lower bounding-box corner lands on the
			// origin; MouseMove can then put that corner at the cursor with a plain translation.
			Matrax3d mx = Matrax3d.CreateTranslated(new Vector3d(-p1.X, -p1.Y, 0));

			foreach (var e in es)
				e.Transform(mx);
		}

		public override bool Initialization()
		{
			Doc.EndRecord();
			Doc.Reduction();

			Doc.OpenFindPoint(true);
			Doc.SetMouseString3("选择放置点");
			Doc.StartRecord();

			// Previews are copies, so ES stays at the origin for every MouseMove.
			Doc.DynamicEntityS = ES.Select((Entity e) => e.Copy()).ToList();
			return true;
		}

		public override void LMouseDown(Point pt)
		{
			// 假设这个放置点就是左下角
			var p2 = Doc.FindPoint().To2d();
			Doc.AddEntityS(Doc.DynamicEntityS);

			Doc.setTool(null);
		}

		public override void RMouseDown(Point pt)
		{
			Doc.setTool(null);
		}

		public override void MouseMove(Point pt)
		{
			var pn = Doc.FindPoint();
			var mx = Matrax3d.CreateTranslated(new Vector3d(pn.X, pn.Y, 0));
			Doc.DynamicEntityS = ES.Select((Entity e) => {
				var ne = e.Copy();
				ne.Transform(mx);
				return ne;
			}).ToList();
		}
	}
}
