/*
 * Defines a line entity that places marks along a segment: after an offset of QB from the start,
 * one every JJ, stopping QB before the end, with one more at that stop point if the leftover gap
 * is over 0.3 of a spacing. TJen holds one or two specs in text, which the nested LIJIN struct
 * parses by regex and formats back. GetJinData repeats the same layout to produce one JianTu per
 * point per row. It alternates two JB_ZJ values and two LIJIN specs and reverses direction on
 * every row. WriteFiele and ReadFiele must keep the same field order.
 */
using Grand;
using Snow;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace BasePlate
{
	class WallGrapPoint : Entity
	{
		private Point2d startPoint;
		private Point2d endPoint;

		private JB_2ZJ_JJ myJBZJ;
		private uint myPai;
		private uint myQB;
		private string myTJen;
		private string myBeizu;

		public WallGrapPoint()
		{
			this.myPai = 1;
			this.myTJen = "100/50";
			this.myBeizu = "";
		}

		/// <summary>
		/// Defaults are set first and then overwritten; tj and bz are stored as given, without the
		/// parsing or trimming that the TJen and Beizu setters apply.
		/// </summary>
		public WallGrapPoint(Point2d sp,Point2d ep,JB_2ZJ_JJ jb,uint pai,uint qb,string tj,string bz)
		{
			this.myPai = 1;
			this.myTJen = "100/50";
			this.myBeizu = "";

			this.startPoint = sp;
			this.endPoint = ep;
			this.myJBZJ = jb;
			this.myPai = pai;
			this.myQB = qb;
			this.myTJen = tj;
			this.myBeizu = bz;
		}

		[EntityAttribute(Matching = true)]
		[Category("墙立筋")]
		[DisplayName("立筋")]
		public string JBZJ
		{
			get { return this.myJBZJ.ToString(); }
			set
			{
				// When Extract returns null, the earlier value stays unchanged.
				JB_2ZJ_JJ? jb = JB_2ZJ_JJ.Extract(ref value, false);
				if (jb != null)
				{
					myJBZJ = jb.Value;
				}
			}
		}

		[Category("墙立筋")]
		[DisplayName("排数")]
		[EntityAttribute(Matching = true)]
		public uint PAI
		{
			get { return this.myPai; }
			set { this.myPai = value; }
		}

		[Category("墙立筋")]
		[DisplayName("起步距")]
		[EntityAttribute(Matching = true)]
		public uint QB
		{
			get { return this.myQB; }
			set { this.myQB = value; }
		}

		[DisplayName("立筋尺寸")]
		[Category("墙立筋")]
		[EntityAttribute(Matching = true)]
		public string TJen
		{
			get { return this.myTJen; }
			set
			{
				// The first parse, with isdl true, removes its match from value, so the second
				// parse reads what follows. If the first yields nothing, myTJen becomes empty.
				string sy = new LIJIN(ref value, true).ToString();
				myTJen = sy;
				if (sy == "")
				{
					return;
				}
				sy = new LIJIN(ref value, false).ToString();
				if (sy != "")
				{
					myTJen = myTJen + "；" + sy;
				}
			}
		}

		[EntityAttribute(Matching = true)]
		[DisplayName("备注")]
		[Category("墙立筋")]
		public string Beizu
		{
			get { return this.myBeizu; }
			set { this.myBeizu = value.Trim(); }
		}



		[Browsable(false)]
		public Point2d StartPoint
		{
			get { return this.startPoint; }
			set { this.startPoint = value; }
		}

		[Browsable(false)]
		public Point2d EndPoint
		{
			get { return this.endPoint; }
			set { this.endPoint = value; }
		}

		public override void Draw(Geometry g)
		{
			// Example: with a segment 1000 long, QB 50 and JJ 200, len is 950 and circles fall at
			// 50, 250, 450, 650 and 850. Then sy = (950-850)/200 = 0.5 > 0.3, so one more circle
			// falls at 950. If len is not past QB, no loop runs and sy is at most zero, so nothing
			// is drawn.
			Vector2d v = endPoint - startPoint;
			double len = v.Length() - myQB;
			v = v.Normal();

			double j = myQB, j0 = j;
			while (j < len)
			{
				Point2d p = startPoint + v * j;
				g.DrawCircle(p.To3d(), 15);
				j0 = j;
				j += (double)myJBZJ.JJ;
			}
			double sy = (len - j0) / myJBZJ.JJ;
			if (sy > 0.3)
			{
				Point2d p = startPoint + v * len;
				g.DrawCircle(p.To3d(), 15);
			}
		}

		/// <summary>
		/// Grip data 1 is the start, 2 is the end and 0 is the midpoint; MoveGripPoints moves both
		/// ends for grip 0.
		/// </summary>
		public override void GetGripPoints(List<Grip> grips)
		{
			grips.Add(new Grip(this, startPoint.To3d(), 1));
			grips.Add(new Grip(this, endPoint.To3d(), 2));
			grips.Add(new Grip(this, (startPoint + (endPoint - startPoint) * 0.5).To3d(), 0));
		}

		public override void MoveGripPoints(Grip g, Vector3d offset)
		{
			int i = (int)g.Data;
			if (i == 0)
			{
				startPoint += offset;
				endPoint += offset;
			}
			else if (i == 1)
			{
				startPoint += offset;
			}
			else if (i == 2)
			{
				endPoint += offset;
			}
		}

		public override void Transform(Matrax3d m)
		{
			startPoint = startPoint.Transform(m);
			endPoint = endPoint.Transform(m);
		}

		public override void WriteFiele(SnowFile f)
		{
			// A leading Int16 is written here and read back and skipped in ReadFiele, so both
			// methods must keep the same order.
			f.WriteInt16(0);
			base.WriteFiele(f);
			f.WritePoint2d(startPoint);
			f.WritePoint2d(endPoint);

			myJBZJ.Write(f);
			// The uint fields are stored as Int32 and cast back to uint on read.
			f.WriteInt32((int)myPai);
			f.WriteInt32((int)myQB);
			f.WriteString(myTJen);
			f.WriteString(myBeizu);
		}

		public override void ReadFiele(SnowFile f)
		{
			f.ReadInt16();
			base.ReadFiele(f);
			startPoint = f.ReadPoint2d();
			endPoint = f.ReadPoint2d();

			myJBZJ = JB_2ZJ_JJ.Read(f);
			myPai = (uint)f.ReadInt32();
			myQB = (uint)f.ReadInt32();
			myTJen = f.ReadString();
			myBeizu = f.ReadString();
		}

		/// <summary>
		/// Holds up to two parsed specs, each with a length, bottom and top values, end codes (1 or
		/// 2, 0 when absent) and an S flag.
		/// </summary>
		internal struct LIJIN
		{
			public uint Len, BWG, TWG, Len2, BWG2, TWG2;
			public uint BTao, TTao, BTao2, TTao2;
			public bool isS, isS2;

			public LIJIN(ref string m, bool isdl)
			{
				Len = BWG = TWG = Len2 = BWG2 = TWG2 = 0;
				BTao = TTao = BTao2 = TTao2 = 0;
				isS = isS2 = false;

				string h6 = "\\s*(?<h6>\\d+)?\\s*([0-9\\(][Ａ-Ｗａ-ｗ0-9Α-Ωα-ω（）\\(\\)]+[）\\)]?)";
				string h7 = "\\s*筋?\\s*([\\(（]\\s*(?<type>[sS双])\\s*[）\\)])?\\s*";
				string h8 = "(M\\s*H\\s*[zZｚＺ])?\\s*(B\\s*T\\s*[aAａＡ]\\s*[NnＮｎ]\\s*[gGｇＧ]?(?<b>[k＋+])?)?";
				string h9 = "\\d*\\s*(?<bwg>((\\d+)|(B\\s*T\\s*[aAａＡ]\\s*[NnＮｎ]\\s*[gGｇＧ]\\d*))?)\\s*/\\s*";
				string ha = "(((((M\\s*H\\s*[zZｚＺ])?\\s*)|(-\\s*)|(B*(?<t>[kＫkｋ])+)?[zZｚＺ]?)))?";
				string hb = "(?<twg>\\d+)?";

				// ljz is one spec whose named groups bwg, len, twg, type, b and t fill the fields;
				// r1 requires two specs joined by a vertical bar.
				string wgls = h9 + hb + h7 + "(?<len>[\\(（\\+＋]?\\d+?\\+?\\d*?[）\\)]?R?)";

				string ljz = h6 + wgls + ha
				  + h8 + "/" + ha + wgls + "\\s*";
				string r1 = @"(" + ljz + @")\|(" + ljz + @")";
				if (Regex.IsMatch(m, r1))
				{
					var v = Regex.Match(m, r1);
					string vv = v.Value;
					// Only the first r1 match is used: ljz gives the first spec, is removed once,
					// and is then matched again for the second.
					var vc = Regex.Match(vv, ljz);
					BWG = (uint)Text.Val(vc.Groups["bwg"].Value);
					Len = (uint)Text.Val(vc.Groups["len"].Value);
					TWG = (uint)Text.Val(vc.Groups["twg"].Value);
					isS = vc.Groups["type"].Value != "";
					if (vc.Groups["b"].Value != "")
					{
						// A captured k gives 2 and any other capture gives 1; CTao maps 1 to B and
						// 2 to K.
						BTao = (uint)(vc.Groups["b"].Value.ToLower() == "k" ? 2 : 1);
					}
					if (vc.Groups["t"].Value != "")
					{
						TTao = (uint)(vc.Groups["t"].Value.ToLower() == "k" ? 2 : 1);
					}
					vv = new Regex(ljz).Replace(vv, "", 1);
					if (Regex.IsMatch(vv, ljz))
					{
						vc = Regex.Match(vv, ljz);
						BWG2 = (uint)Text.Val(vc.Groups["bwg"].Value);
						Len2 = (uint)Text.Val(vc.Groups["len"].Value);
						TWG2 = (uint)Text.Val(vc.Groups["twg"].Value);
						isS2 = vc.Groups["type"].Value != "";
						if (vc.Groups["b"].Value != "")
						{
							BTao2 = (uint)(vc.Groups["b"].Value.ToLower() == "k" ? 2 : 1);
						}
						if (vc.Groups["t"].Value != "")
						{
							TTao2 = (uint)(vc.Groups["t"].Value.ToLower() == "k" ? 2 : 1);
						}
					}
					if	(isdl)
					{
						// The matched pair is cut from the caller's string so that a later parse
						// continues after it.
						m = new Regex(r1).Replace(m, "", 1);
					}
				}
			}

			private string CTao(uint v)
			{
				if (v == 1)
				{
					return "B";
				}
				else if (v == 2)
				{
					return "K";
				}
				return "";
			}

			/// <summary>
			/// Example: le 300, bg 100, tg 50 gives "100/300/50", plus "S" when s is set. With le
			/// 300, bg 100, tg 0, bt 1, tt 2, tt is dropped, which gives "B100/300".
			/// </summary>
			private string getString(uint le, uint bg, uint tg, uint bt, uint tt, bool s)
			{
				if (le == 0) { return ""; }
				string lz = le.ToString();
				if (bg > 0)
				{
					lz = bg + "/" + lz;
				}
				if (tg > 0)
				{
					lz = lz + "/" + tg;
				}
				if (bg == 0 || tg == 0)
				{
					if (bt != 0 && tt != 0)
					{
						if (bg != 0 || tg != 0)
						{
							tt = 0;
						}
					}
					
					if (bt != 0)
					{
						lz = CTao(bt) + lz;
					}
					if (tt != 0)
					{
						lz = lz + CTao(tt);
					}
				}
				else if (s)
				{
					lz = lz + "S";
				}
				return lz;
			}

			public override string ToString()
			{
				// An empty first spec makes the whole result empty; a second spec is added between
				// full-width semicolons, with a trailing one.
				string all = getString(Len, BWG, TWG, BTao, TTao, isS);
				if (all == "")
				{
					return "";
				}
				string a2 = getString(Len2, BWG2, TWG2, BTao2, TTao2, isS2);
				if (a2 != "")
				{
					all = all + "；" + a2 + "；";
				}
				return all;
			}

			/// <summary>
			/// Setting SL to 0 marks the entry to be skipped, because GetJinData keeps only entries
			/// with SL above zero. The case with a top value but no bottom value also sets SL to 0.
			/// </summary>
			private void thisData(JianTu tu, uint le, uint bg, uint tg, uint bt, uint tt, bool s)
			{
				if (le == 0)
				{
					tu.SL = 0;
					return;
				}
				if (bg > 0 && tg > 0)
				{
					tu.LEN = new string[] { le.ToString() };
					tu.LWG = new string[] { "B", bg.ToString() };
					tu.RWG = new string[] { s ? "T" : "B", tg.ToString() };
				}
				else if (bg == 0 && tg == 0)
				{
					tu.LEN = new string[] { le.ToString() };
					if (bt != 0)
					{
						tu.LWG = new string[] { bt == 2 ? "KB" : "BTN" };
					}
					if (tt != 0)
					{
						tu.RWG = new string[] { tt == 2 ? "KT" : "BTN" };
					}
				}
				else if (bg > 0)
				{
					tu.LEN = new string[] { le.ToString() };
					tu.LWG = new string[] { "B", bg.ToString() };
					if (tt != 0)
					{
						tu.RWG = new string[] { tt == 2 ? "KT" : "BTN" };
					}
				}
				else
				{
					tu.SL = 0;
				}
			}

			public void Data(JianTu tu, bool isOne)
			{
				// The first spec is used on every third point or when there is no second spec;
				// otherwise the second is used.
				if (isOne || Len2 == 0)
				{
					thisData(tu, Len, BWG, TWG, BTao, TTao, isS);
				}
				else
				{
					thisData(tu, Len2, BWG2, TWG2, BTao2, TTao2, isS2);
				}
			}
		}

		internal class LIJIN_DATA
		{
			public Point2d PT;
			public JianTu JTU;
			public LIJIN_DATA(Point2d pt, JianTu d)
			{
				PT = pt;
				JTU = d;
			}
		}

		public void GetJinData(List<LIJIN_DATA> js)
		{
			string txt = myTJen;
			if (string.IsNullOrWhiteSpace(txt))
			{
				return;
			}
			// lj1 consumes its match from txt, so lj2 parses the rest, falling back to lj1 when
			// nothing more parses.
			LIJIN lj1 = new LIJIN(ref txt, true);
			if (lj1.Len == 0)
			{
				return;
			}
			LIJIN lj2 = new LIJIN(ref txt, false);
			if (lj2.Len == 0)
			{
				lj2 = lj1;
			}
			List<Point2d> ps = new List<Point2d>();
			List<bool> liji = new List<bool>();
			Vector2d v = endPoint - startPoint;
			double len = v.Length() - myQB;
			v = v.Normal();

			double j = myQB, j0 = j;
			int lk = 0;
			// lk counts 1 to 3 so that liji is true on every third point; for six points the flags
			// are F,F,T,F,F,T.
			while (j < len)
			{
				Point2d p = startPoint + v * j;
				ps.Add(p);
				lk++;
				liji.Add(lk == 3);
				if (lk == 3)
				{
					lk = 0;
				}
				j0 = j;
				j += (double)myJBZJ.JJ;
			}
			double sy = (len - j0) / myJBZJ.JJ;
			if (sy > 0.3)
			{
				Point2d p = startPoint + v * len;
				ps.Add(p);
				// The final point continues the count of three without resetting it.
				lk++;
				liji.Add(lk == 3);
			}

			// jzj and ljty_di flip between 0 and 1 for each point and carry over between rows, so
			// the alternation does not restart at each row.
			JB_ZJ[] tjjzj = new JB_ZJ[] { myJBZJ.JBZJ1, myJBZJ.JBZJ2 };
			int jzj = 0;
			LIJIN[] ljty = new LIJIN[] { lj1, lj2 };
			int ljty_di = 0;

			bool sc = true;
			// Every row reuses the same points. sc makes the first row run from start to end, the
			// next from end to start, and so on; myPai 0 gives no output.
			for (uint pai = myPai; pai > 0; pai--)
			{
				if (sc)
				{
					for (int i = 0; i < ps.Count; i++)
					{
						JianTu tu = new JianTu();
						tu.JB = tjjzj[jzj++];
						tu.BZ = "@" + myJBZJ.JJ + "且≤300；" + myBeizu;
						ljty[ljty_di++].Data(tu, liji[i]);
						if (tu.SL > 0)
						{
							js.Add(new LIJIN_DATA(ps[i], tu));
						}

						if (jzj == 2)
						{
							jzj = 0;
						}
						if (ljty_di == 2)
						{
							ljty_di = 0;
						}
					}
				}
				else
				{
					for (int i = ps.Count - 1; i >= 0; i--)
					{
						JianTu tu = new JianTu();
						tu.JB = tjjzj[jzj++];
						tu.BZ = "@" + myJBZJ.JJ + "且≤300；" + myBeizu;
						ljty[ljty_di++].Data(tu, liji[i]);
						if (tu.SL > 0)
						{
							js.Add(new LIJIN_DATA(ps[i], tu));
						}

						if (jzj == 2)
						{
							jzj = 0;
						}
						if (ljty_di == 2)
						{
							ljty_di = 0;
						}
					}
				}
				sc=!sc;
			}
		}

	}
}
