/*
 * Provides editor commands and two helpers. FF chains segments and arcs into a blue polyline
 * wrapped as a MultiLines. FF3 asks a nearby MultiLines to add a joint. FF4 builds a RingSleeve
 * from two diagonal corners. RingSleeve keeps four corners in a closed loop, per-side length
 * overrides, a name, a rebar spec and a remark. Its Draw2 serves both drawing and grip collection,
 * and grip ids (corners 10–13, side labels 20–23, name 31, spec 32) route drags and dropped text
 * into ReceiveInput.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;
using Snow;

namespace BasePlate {
	//多线接头
	class MulJeTouGrip : Grip {
		Vector2d N; public int ID1, ID2;
		public SLength Left; public SLength? Right;
		double Angle;
		int isFan;
		public MulJeTouGrip(Entity e, Point3d pt, Vector2d v, int id1, int id2, SLength l) : base(e, pt, null) {
			Right = null;
			N = v; ID1 = id1; ID2 = id2; Left = l;
			// Draw treats isFan == -1 as the flipped case: the label offsets along N change sign
			// and the alignment flags 0 and 2 swap.
			isFan = Geometry.Reading(v);
			N *= isFan;
			Angle = N.Angle();
		}
		public override void Draw(Geometry g, double z) {
			double r = 6 * z;
			g.SetColor(0, 127, 255);
			g.DrawCircle(Point, r);
			g.FillCircle(Point, r);
			g.DrawString(Left.ToString(), Point + (N.Rotate90() * 100).To3d() - (N * 100 * isFan).To3d(), 100, Angle, 0.7, isFan == -1 ? 0 : 2);
			if(Right != null) {
				g.DrawString(Right.Value.ToString(), Point + (N.Rotate90() * 100).To3d() + (N * 100 * isFan).To3d(), 100, Angle, 0.7, isFan == -1 ? 2 : 0);
			}
		}
	}
	class FindTextGrip : Grip {
		public FindTextGrip(Entity e, Point3d pt, object t) : base(e, pt, t) {
		}
		public override void Draw(Geometry g, double z) {
			double r = 6 * z;
			g.SetColor(0, 127, 255);
			// The circle is drawn at the current mouse point rather than at the grip's own Point.
			Point3d pt = g.MousePoint();
			g.DrawCircle(pt, r);
		}
	}

	//桥接之类的
	public static class Bridge {
		//桥接
		public static void FF(object dc) {
			Editor editor = (Editor)dc;
			editor.ClearSeleEntityS();
			var ss = editor.SelectEntity("请选择两个端点连接在一起并且方向相同的线段..", (u => u is ISegment2D || u is DbArc));
			if(ss.Status != PromptStatus.Ok) return;
			List<Entity> m_ps = new List<Entity>();
			editor.ForEach(u => {
				if(u is ISegment2D || u is DbArc) {
					// Candidates exclude the picked entity itself and must share its color and
					// layer; FindPolyline chains from the picked entity through them.
					if(u.Equals(ss.Value) == false && u.Color == ss.Value.Color && u.Layer == ss.Value.Layer) {
						m_ps.Add(u);
					}
				}
			});
			FindPolyline find = new FindPolyline(ss.Value, m_ps);
			DbPolyline p = find.GetPolyline();
			// With no chain found nothing is added or committed.
			if(p == null) return;
			p.Color = System.Drawing.Color.Blue;
			p.LineWidth = 50;
			editor.AddEntity(new MultiLines(p), true);
			editor.Commit();
			editor.Draw();
		}

		public static void FF3(object dc) {
			Editor editor = (Editor)dc;
			editor.ClearSeleEntityS();
			var ss = editor.GetPoint("请拾取创建多线接头的位置:");
			if(ss.Status != PromptStatus.Ok) return;
			//点周围十像素
			var res = editor.FindEntityAll((ss.Value.To2d() + new Vector2d(-5, -5)).To3d(), (ss.Value.To2d() + new Vector2d(5, 5)).To3d(), false, (em) => em is MultiLines);
			if(res.Count == 0) return;
			MultiLines m = (MultiLines)res[0];
			// Created and Commit run only when AddJeTou reports a change; Draw runs either way.
			if(m.AddJeTou(ss.Value.To2d())) {
				editor.Created(m);
				editor.Commit();
			}
			editor.Draw();
		}

		public static void FF4(object dc) {
			Editor editor = (Editor)dc;
			editor.ClearSeleEntityS();
			var ss = editor.GetPoint("请拾取对角衬套的起点..");
			if(ss.Status != PromptStatus.Ok) return;
			var ss2 = editor.GetPoint("指定衬套的另一角点..", ss.Value);
			if(ss2.Status != PromptStatus.Ok) return;
			// Diagonal returns null for a box narrower or lower than 50, and then nothing is
			// added.
			RingSleeve m = RingSleeve.Diagonal(ss.Value.To2d(), ss2.Value.To2d());
			if(m == null) return;
			editor.AddEntity(m, true);
			editor.Draw();
		}
	}
	//衬套
	class RingSleeve : Entity {
		//0.上1.右2.下3.左,一个数组,起点，终点又回到起点，连起来首位相连
		Point2d[] mPoint;
		/// <summary>
		/// A zero entry shows the measured length; a nonzero entry changes only the label text,
		/// never the corners.
		/// </summary>
		SLength[] mLen;//0.上1.右2.下3.左,线的长度，！！显示用
		/// <summary>
		/// Stays null until Draw2 first places it; GetGripPoints and WriteFiele read its Value, so
		/// a draw must come first.
		/// </summary>
		Point2d? TextPoint;
		SL_JB_ZJ JBZJ;
		string Name;
		string BZText;
		public RingSleeve() {
			mLen = new SLength[] { 0, 0, 0, 0 };
			TextPoint = null;
			JBZJ = "A8@200x200";
			Name = "衬套";
			BZText = "";
		}
		private RingSleeve(Point2d pt1, Point2d pt2, Point2d pt3, Point2d pt4) {
			mLen = new SLength[] { 0, 0, 0, 0 };
			TextPoint = null;
			JBZJ = "A8@200x200";
			Name = "衬套";
			BZText = "";
			mPoint = new Point2d[] { pt1, pt2, pt3, pt4 };
		}
		//对角衬套
		public static RingSleeve Diagonal(Point2d pt1, Point2d pt2) {
			// Corners go End, (X1,Y2), Start, (X2,Y1), the pairing MoveGripPoints snaps by.
			// Example: a box 30 high returns null.
			Bound2d b = new Bound2d(pt1, pt2);
			if(b.Width < 50 || b.Height < 50) return null;
			return new RingSleeve(b.End, new Point2d(b.X1, b.Y2), b.Start, new Point2d(b.X2, b.Y1));
		}
		//得到展现时，应该绘制的矩形，z返回圆弧半径
		Point2d[] GetPoints(ref double z) {
			Vector2d v = mPoint[1] - mPoint[0];
			Vector2d v1 = v.Normal();
			Vector2d v2 = (mPoint[3] - mPoint[0]);
			Vector2d v3 = v2.Normal();
			// A unit vector dotted with its own side gives that side's length, so z is the shorter
			// of sides 0-1 and 0-3 over 50; lengths 1000 and 500 give z = 10.
			z = Math.Min(v1 * (mPoint[1] - mPoint[0]), v3 * (mPoint[3] - mPoint[0]));
			z /= 50;
			if(v1.Position(v3) == 0) {//方形，不用特殊处理
				return mPoint;
			}
			else {
				// N bisects the two sides at corner 0; the nine points put a short stroke off that
				// corner before and after the five-point loop.
				Vector2d N = (v1 + v3).Normal();
				//创建
				Point2d[] buf = new Point2d[9];
				// Stroke size is 5z capped at 200; z = 10 gives 50 along each side and 100 along
				// N.
				double len = Math.Min(z * 5, 200);//半径
				double len2 = len * 2;
				buf[1] = mPoint[0] + (v3 * len);
				buf[0] = buf[1] + N * len2;
				buf[2] = mPoint[0];
				buf[3] = mPoint[1];
				buf[4] = mPoint[2];
				buf[5] = mPoint[3];
				buf[6] = mPoint[0];
				buf[7] = mPoint[0] + (v1 * len);
				buf[8] = buf[7] + N * len2;
				return buf;
			}
		}
		int Length(int i) {
			//取长度
			Vector2d pt = (i == 3 ? mPoint[0] : mPoint[i + 1]) - mPoint[i];
			return (int)Math.Round(pt.Length());
		}
		string GetLength(int i) {
			if(mLen[i].IsZero) {
				// Without an override the measured length is converted to MultiLines.UNTI units
				// for display.
				return Text.ToUnitString(Length(i).ToString(), (byte)MultiLines.UNTI);
			}
			return mLen[i].ToString((int)MultiLines.UNTI);
		}
		SLength GetLength2(int i) {
			if(mLen[i].IsZero) {
				return Length(i);
			}
			return mLen[i];
		}
		public override void Draw(Geometry g) {
			Draw2(g);
		}
		//当传过来的是Geometry时，绘制实体,其它时绘制掌控点
		void Draw2(object g) {
			double zedz = 1;
			var pts = GetPoints(ref zedz);
			if(g is Geometry) {
				((Geometry)g).DrawPolyline(pts, Math.Max(1, zedz * 2), false);
			}
			//绘制文字了
			double text_size = zedz * 12;
			double data_d = zedz * 2;
			///左侧的线段
			Vector2d v = mPoint[1] - mPoint[0];
			// Side 0 gets a label only when its rounded squared length differs from the opposite
			// side; otherwise side 2's label stands for both.
			if(Math.Round(v.LengthSqrd()) != Math.Round((mPoint[2] - mPoint[3]).LengthSqrd())) {
				if(g is Geometry) {
					((Geometry)g).EditText(10);
					Geometry.DrawLineString((Geometry)g, GetLength(0), mPoint[1], mPoint[0], text_size, data_d, 0.7);
				}
				else if(g is List<Grip>) {
					// Label grip ids are edit ids 10–13 plus 10; MoveGripPoints subtracts 10
					// before calling ReceiveInput.
					AddGrip(mPoint[1], mPoint[0], data_d + text_size / 2, 20, g);
				}
			}
			//上面的线段
			if(g is Geometry) {
				((Geometry)g).EditText(11);
				Geometry.DrawLineString((Geometry)g, GetLength(1), mPoint[2], mPoint[1], text_size, data_d, 0.7);
			}
			else if(g is List<Grip>) {
				AddGrip(mPoint[2], mPoint[1], data_d + text_size / 2, 21, g);
			}
			//右侧线段了
			if(g is Geometry) {
				((Geometry)g).EditText(12);
				Geometry.DrawLineString((Geometry)g, GetLength(2), mPoint[3], mPoint[2], text_size, data_d, 0.7);
			}
			else if(g is List<Grip>) {
				AddGrip(mPoint[3], mPoint[2], data_d + text_size / 2, 22, g);
			}
			//下侧的线段
			Vector2d Z = mPoint[1] - mPoint[2];
			// Side 3 is labelled only when it differs from side 1, mirroring the side 0 test.
			if(Math.Round(Z.LengthSqrd()) != Math.Round((mPoint[0] - mPoint[3]).LengthSqrd())) {
				if(g is Geometry) {
					((Geometry)g).EditText(13);
					Geometry.DrawLineString((Geometry)g, GetLength(3), mPoint[0], mPoint[3], text_size, data_d, 0.7);
				}
				else if(g is List<Grip>) {
					AddGrip(mPoint[0], mPoint[3], data_d + text_size / 2, 23, g);
				}
			}
			//中间的文字了
			if(TextPoint == null) {
				var bnd = new Bound2d(mPoint);
				// The first draw centres the text horizontally, 1.5 text sizes below Y1; later
				// draws keep whatever TextPoint holds.
				TextPoint = new Point2d(bnd.X1 + bnd.Width / 2, bnd.Y1 - text_size * 1.5);
			}
			text_size *= 1.5;
			Point2d text_pt = TextPoint.Value - new Vector2d(0, text_size);
			if(Name != "") {
				if(g is Geometry) {
					((Geometry)g).EditText(1);
					((Geometry)g).DrawString(Name, text_pt.To3d(), text_size, 0, 0.7, 1);
				}
				else if(g is List<Grip>) {
					((List<Grip>)g).Add(new FindTextGrip(this, (text_pt + new Vector2d(0, text_size / 2)).To3d(), 31));
				}
				// Stepping down one text size plus 30 puts the spec under the name; with no name
				// the spec takes the first line.
				text_pt -= new Vector2d(0, text_size + 30);
			}
			if(g is Geometry) {
				((Geometry)g).EditText(2);
				((Geometry)g).DrawString(JBZJ.RepString + (BZText != "" ? "\n" + BZText : ""), text_pt.To3d(), text_size, 0, 0.7, 1);
			}
			else if(g is List<Grip>) {
				((List<Grip>)g).Add(new FindTextGrip(this, (text_pt + new Vector2d(0, text_size / 2)).To3d(), 32));
			}
			//绘制其实看就是 先绘制矩形，再绘制一些限定数字
		}
		/// <summary>
		/// The grip sits at the side's midpoint, pushed along the unit normal by off, the same
		/// distance Draw2 uses for the label.
		/// </summary>
		void AddGrip(Point2d sp, Point2d ep, double off, int id, object gs) {
			SegmentLine2d sl = new SegmentLine2d(sp, ep);
			Point2d from = sl.MidPoint;
			Vector2d v = sl.Vector();
			Vector2d dv = v.Normal().Rotate90();
			from += dv * off;
			((List<Grip>)gs).Add(new FindTextGrip(this, from.To3d(), id));
		}
		//接受输入的代码
		public override bool ReceiveInput(string txt, object data) {
			if(data is int) {
				int id = (int)data;
				if(id >= 10 && id <= 13) {//改变长度
					// A leading ↑ moves the geometry to the given length instead of only
					// overriding the label.
					bool isUp = txt.StartsWith("↑");
					if(isUp) txt = txt.Substring(1);
					id -= 10;
					SLength? len = SLength.Extract(ref txt, (int)MultiLines.UNTI, false);
					// Text without a length clears the override, so the measured value shows
					// again.
					if(len == null) {
						mLen[id] = SLength.ZERO;
						return true;
					}
					// Lengths under 50 are refused, the same minimum Diagonal uses.
					if(len.Value.Min < 50) return false;
					// One end of the side stays fixed and the other slides along the side: sides 0
					// and 3 move corner 0, side 1 moves corner 1, side 2 moves corner 3. Example:
					// side 1 set to ↑600 puts corner 1 600 from corner 2.
					if(isUp) {
						if(id == 0) {
							mPoint[0] = mPoint[1] + (mPoint[0] - mPoint[1]).Normal() * len.Value.Min;
						}
						else if(id == 1) {
							mPoint[1] = mPoint[2] + (mPoint[1] - mPoint[2]).Normal() * len.Value.Min;
						}
						else if(id == 2) {
							mPoint[3] = mPoint[2] + (mPoint[3] - mPoint[2]).Normal() * len.Value.Min;
						}
						else if(id == 3) {
							mPoint[0] = mPoint[3] + (mPoint[0] - mPoint[3]).Normal() * len.Value.Min;
						}
						mLen[id] = len.Value.IsOne ? SLength.ZERO : len.Value;
						return true;
					}
					// If the text left after extraction equals the measured length, the override
					// is cleared; any other value is stored.
					if(txt == Length(id).ToString()) {
						mLen[id] = SLength.ZERO;
					}
					else {
						mLen[id] = len.Value;
					}
					return true;
				}
				else if(id == 1) {//名称
					// Returns true only for a changed name; an unchanged one falls through to
					// false.
					txt = txt.Trim();
					if(txt != Name) {
						Name = txt; return true;
					}
				}
				else if(id == 2) {//文字，标号(在这一块分配出来，主要解析来自文本，
					string AName = "";
					bool isExt = false;
					// With no name yet, the token before the first space becomes a name candidate
					// and is removed, but it is adopted only if a spec also parses.
					if(Name == "") {//还是要对其先取 A1 这样的字符
						int p = txt.IndexOf(' ');
						if(p > 0) {
							string buf = txt.Substring(0, p).Trim();
							if(buf != Name) {
								AName = buf;
								isExt = true;
							}
							txt = txt.Substring(p + 1);
						}
					}
					txt = JB.Replace(txt, false);
					var jb = SL_JB_ZJ.Extract(ref txt, true);
					if(isExt && jb != null) {
						Name = AName;
					}
					if(jb != null) {
						var bz = txt.Split('\n');
						// The assignment sits inside the comparison: the old remark is compared
						// with the new one (trimmed second line, or empty) and a difference counts
						// as a change.
						if(BZText != (BZText = bz?.Length > 1 ? bz[1].Trim() : "")) {
							isExt = true;
						}
					}
					if(jb != null && jb.Value != JBZJ) {
						JBZJ = jb.Value;
						isExt = true;
					}
					return isExt;
				}
			}
			return false;
		}
		public override void GetGripPoints(List<Grip> grips) {
			// Ids 1 and 10–13 match MoveGripPoints' branches; Draw2 then appends label grips
			// 20–23, 31 and 32.
			grips.Add(new Grip(this, TextPoint.Value.To3d(), 1));
			grips.Add(new Grip(this, mPoint[0].To3d(), 10));
			grips.Add(new Grip(this, mPoint[1].To3d(), 11));
			grips.Add(new Grip(this, mPoint[2].To3d(), 12));
			grips.Add(new Grip(this, mPoint[3].To3d(), 13));
			Draw2(grips);
		}
		public override void MoveGripPoints(Grip g, Vector3d offset) {
			int id = (int)g.Data;
			if(id >= 10 && id <= 13) {
				id -= 10;
				Point2d pt = mPoint[id] + offset;
				//对齐对称点了
				var oPt = mPoint[Math.Abs(id - 3)];
				int id2 = 1 - id;
				if(id2 < 0) id2 += 4;
				var oPt2 = mPoint[id2];
				if(Math.Abs(oPt.X - pt.X) < 20) {
					pt.X = oPt.X;
				}
				if(Math.Abs(oPt2.Y - pt.Y) < 20) {
					pt.Y = oPt2.Y;
				}
				mPoint[id] = pt;
			}
			else if(id == 1) {//变换文字位置
				Point2d pt = g.Point.To2d() + offset;
				TextPoint = pt;
			}
			else if(id >= 20 && id <= 23) {//长度标注
				// The drop point picks a text entity whose content is fed to ReceiveInput as if
				// typed; Created runs only when something changed.
				if(!g.entity.Equals(this)) return;
				id -= 10;
				string buf = PointSele(g.Point + offset);
				if(buf != null) {
					if(ReceiveInput(buf, id)) {
						Created();
					}
				}
			}
			else if(id == 31) {//批注
				if(!g.entity.Equals(this)) return;
				id -= 30;
				string buf = PointSele(g.Point + offset);
				if(buf != null) {
					if(ReceiveInput(buf, id)) {
						Created();
					}
				}
			}
			else if(id == 32) {//标号备注
				if(!g.entity.Equals(this)) return;
				id -= 30;
				string buf = PointSele(g.Point + offset);
				if(buf != null) {
					// A parsed spec replaces JBZJ outright; otherwise the whole text becomes the
					// remark, and Created runs either way.
					buf = JB.Replace(buf, false);
					var jb = SL_JB_ZJ.Extract(ref buf, false);
					if(jb != null) {
						JBZJ = jb.Value;
					}
					else {
						BZText = buf.Trim();
					}
					Created();
				}
			}
		}
		/// <summary>
		/// Returns the first IText text under the point, or null when there is no document or no
		/// text is hit.
		/// </summary>
		string PointSele(Point3d pt) {
			if(Doc() == null) return null;
			SnowDraw draw = (SnowDraw)Doc();
			string txt = null;
			draw.SeleEntityFun(draw.FormPoint(pt), (et => {
				if(txt == null && et is IText) {
					txt = ((IText)et).Text; return true;
				}
				return false;
			}));
			return txt;
		}

		public override void WriteFiele(SnowFile f) {
			base.WriteFiele(f);
			// ReadFiele must follow this order: zero byte, text point, spec, name, remark,
			// corners, then a count byte of 0 or 4 with that many lengths.
			f.WriteByte(0);
			f.WritePoint2d(TextPoint.Value);
			JBZJ.Write(f);
			f.WriteText(Name);
			f.WriteText(BZText);
			f.WritePoint2dArray(mPoint);
			if(mLen[0].IsZero && mLen[1].IsZero && mLen[2].IsZero && mLen[3].IsZero) {
				f.WriteByte(0);
			}
			else {
				f.WriteByte(4);
				mLen[0].Write(f);
				mLen[1].Write(f);
				mLen[2].Write(f);
				mLen[3].Write(f);
			}
		}
		public override void ReadFiele(SnowFile f) {
			base.ReadFiele(f);
			f.ReadByte();
			TextPoint = f.ReadPoint2d();
			JBZJ = f.ReadObject<SL_JB_ZJ>();
			Name = f.ReadText();
			BZText = f.ReadText();
			mPoint = f.ReadPoint2dArray();
			//长度读取
			{
				int c = f.ReadByte();
				mLen = new SLength[] { SLength.ZERO, SLength.ZERO, SLength.ZERO, SLength.ZERO };
				// Any count other than 4 leaves all overrides zero.
				if(c == 4) {
					mLen[0] = f.ReadObject<SLength>();
					mLen[1] = f.ReadObject<SLength>();
					mLen[2] = f.ReadObject<SLength>();
					mLen[3] = f.ReadObject<SLength>();
				}
			}
		}
		/// <summary>
		/// Overrides in mLen are not transformed, so a scaled side keeps its typed label.
		/// </summary>
		public override void Transform(Matrax3d m) {
			mPoint[0] = mPoint[0].Transform(m);
			mPoint[1] = mPoint[1].Transform(m);
			mPoint[2] = mPoint[2].Transform(m);
			mPoint[3] = mPoint[3].Transform(m);
			if(TextPoint != null) {
				TextPoint = TextPoint.Value.Transform(m);
			}
		}

		public void SendOut(BookOutput bk) {
			//多线,支持衬套了
			Vector2d v = mPoint[1] - mPoint[0];
			// The label path needs both pairs of opposite sides equal in rounded squared length
			// and a dot product of the unit sides at corner 0 below 0.01745, such as 0 for a right
			// angle.
			if(Math.Round(v.LengthSqrd()) == Math.Round((mPoint[2] - mPoint[3]).LengthSqrd())) {
				Vector2d v1 = mPoint[1] - mPoint[2];
				if(Math.Round(v1.LengthSqrd()) == Math.Round((mPoint[0] - mPoint[3]).LengthSqrd())) {
					Vector2d v2 = mPoint[1] - mPoint[0];
					Vector2d v1v = v2.Normal();
					Vector2d v3 = mPoint[3] - mPoint[0];
					Vector2d v3v = v3.Normal();
					if(v1v * v3v < 0.01745) {//正方形
						//给线，不要给多线
						bk.Start();
						bk.SLJBZJ = JBZJ;
						bk.Name = Name;
						bk.BeiZhu = BZText;
						bk.AddBH("衬套");
						// Side 2 goes out first, then side 1, each measured or overridden.
						bk.AddLength(GetLength2(2));
						bk.AddLength(GetLength2(1));
						bk.End();
						return;
					}
				}
			}
			// Other shapes go out as a closed MultiLines of five points, the last repeating corner
			// 0, with end type 37.
			var m = new MultiLines();
			m.MEndType = 37;
			m.JBZJ = JBZJ;
			m.Name = Name;
			m.BZText = BZText;
			m.Points = new MultiLines.MPT[] { new PolyPoint(mPoint[0]), new PolyPoint(mPoint[1]), new PolyPoint(mPoint[2]), new PolyPoint(mPoint[3]), new PolyPoint(mPoint[0]) };
			m.SendOut(bk);
		}
	}
}
