/*
 * Models the mirrored counterpart of the lower beam, a beam hanging from the top of the plate. Its
 * bar heights are measured down from the plate height. Update places three bar runs across the
 * opening. DrawFacade dimensions JicuH and FubanH downward from the top edge. DrawPo draws the
 * section in negative y, flipping the stirrup vertically. Edits arrive through ReceiveInput by the
 * same tags 0–5 used when drawing. Rows hidden by a blank entry are restored through grips handled
 * in GetGripPo and MoveGripPo.
 */
using Grand;
using Snow;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Windows.Forms;


using System.Runtime.CompilerServices;


namespace BasePlate
{
	/// <summary>
	/// It derives from the same base as the lower beam, and every y here is taken downward from the
	/// top.
	/// </summary>
	internal class UpperBeam_1 : LowerBeamBase
	{
	
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal override void Update()
		{
			double ldoor = this.protect.Ldoor;
			double height = this.protect.Height;
			this.Jins = new ProtectJin[3];
			// The runs extend 16 × Lfe beyond each side of the opening, as in the lower beam.
			int num = 16 * this.protect.Lfe;
			// This row sits _bf2 above the beam's lower face, e.g. plate height 3000, Height 600,
			// _bf2 40 gives 2440.
			this.Jins[0] = new ProtectJin((SL_JB_ZJ_JJ)StringPool.Get(32822), ldoor - num, ldoor + this.protect.HoleWide + num, height - this.Height + this.protect._bf2, 0, 0);
			// The middle row sits below JicuH by half of (FubanH − _bf2).
			this.Jins[1] = new ProtectJin((SL_JB_ZJ_JJ)StringPool.Get(32834), ldoor - num, ldoor + this.protect.HoleWide + num, height - this.JicuH - (this.FubanH - this.protect._bf2) / 2, 0, 0);
			// This row sits _bf3 below the plate's top edge.
			this.Jins[2] = new ProtectJin((SL_JB_ZJ_JJ)StringPool.Get(32852), ldoor - num, ldoor + this.protect.HoleWide + num, height - this.protect._bf3, 0, 0);
		}
		
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal override void DrawFacade(Snow.Geometry g)
		{
			// Nothing is drawn until Update has created Jins.
			if (this.Jins == null)
			{
				return;
			}
			g.SetColor(Color.Red);
			for (int i = 0; i < this.Jins.Length; i++)
			{
				this.Jins[i].Draw(g);
			}
			g.SetColor(Color.Teal);
			double width = this.protect.Width;
			double num = this.protect.Height;
			g.EditText(new object[]
			{
				this,
				0
			});
			// The first dimension spans the JicuH band at the top, tagged 0 for editing.
			ThisPlate.DrawRotatedDim(g, 1, new Point2d(width, num - (double)this.JicuH), new Point2d(width, num), new Point2d(width + 500.0, num), true);
			// The top is moved down so the FubanH dimension starts where the JicuH band ends.
			num -= (double)this.JicuH;
			g.EditText(new object[]
			{
				this,
				1
			});
			ThisPlate.DrawRotatedDim(g, 1, new Point2d(width, num - (double)this.FubanH), new Point2d(width, num), new Point2d(width + 500.0, num), true);
		}
		
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal override bool ReceiveInput(string txt, object data)
		{
			// Tags 0–1 are heights of at least 50, tags 2–4 are bar rows, and tag 5 is the stirrup
			// spec with a spacing above zero.
			int num = (int)data;
			if (num < 2)
			{
				int num2 = (int)Text.Val(txt);
				if (num2 < 50)
				{
					return false;
				}
				if (num != 0)
				{
					if (num != 1)
					{
						return false;
					}
					this.FubanH = num2;
				}
				else
				{
					this.JicuH = num2;
				}
			}
			else
			{
				// A blank entry hides row 3 or 4 through a _mod bit instead of clearing its spec.
				if (string.IsNullOrWhiteSpace(txt))
				{
					if (num == 3)
					{
						this._mod |= 1;
					}
					else
					{
						if (num != 4)
						{
							return false;
						}
						this._mod |= 2;
					}
					return true;
				}
				// The text is normalized and parsed into a bar spec; a failed parse returns false
				// and leaves the fields unchanged.
				string text = JB.Replace(txt, false);
				SL_JB_ZJ_JJ? sl_JB_ZJ_JJ = SL_JB_ZJ_JJ.Create(ref text, StringPool.Get(32864));
				if (sl_JB_ZJ_JJ == null)
				{
					return false;
				}
				if (num != 2)
				{
					if (num != 4)
					{
						if (num != 3)
						{
							if (num == 5 && sl_JB_ZJ_JJ.Value.JJ > 0u)
							{
								this._GuJin = new JB_ZJ_JJ(sl_JB_ZJ_JJ.Value.ToString());
							}
							else
							{
								return false;
							}
						}
						else
						{
							this.Jins[2]._jb = sl_JB_ZJ_JJ.Value;
						}
					}
					else
					{
						this.Jins[1]._jb = sl_JB_ZJ_JJ.Value;
					}
				}
				else
				{
					this.Jins[0]._jb = sl_JB_ZJ_JJ.Value;
				}
			}
			return true;
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal override void DrawPo(Snow.Geometry g)
		{
			g.SetColor(Color.White);
			// The outline mirrors the lower beam downward: ledges at −JicuH and the section down
			// to −Height.
			g.DrawLine((double)(-(double)this.QW), 0.0, (double)(this.QW * 2), 0.0);
			g.DrawLine((double)(-(double)this.QW), (double)(-(double)this.JicuH), 0.0, (double)(-(double)this.JicuH));
			g.DrawLine((double)this.QW, (double)(-(double)this.JicuH), (double)(this.QW * 2), (double)(-(double)this.JicuH));
			g.DrawLine(0.0, (double)(-(double)this.JicuH), 0.0, (double)(-(double)this.Height));
			g.DrawLine((double)this.QW, (double)(-(double)this.JicuH), (double)this.QW, (double)(-(double)this.Height));
			g.DrawLine(0.0, (double)(-(double)this.Height), (double)this.QW, (double)(-(double)this.Height));
			// These are the stirrup corners, inset _bf3 below the top and _bf2 above the lower
			// face.
			Point2d point2d = new Point2d((double)this.protect._bf5, (double)(-this.protect._bf3));
			Point2d point2d2 = new Point2d((double)this.protect._bf5, (double)(-this.Height + this.protect._bf2));
			Point2d point2d3 = new Point2d((double)(this.QW - this.protect._bf5), (double)(-this.Height + this.protect._bf2));
			Point2d point2d4 = new Point2d((double)(this.QW - this.protect._bf5), (double)(-this.protect._bf3));
			g.SetColor(Color.Red);
			g.PushMatrix();
			g.Translated(point2d.To3d());
			// The y axis is flipped so the stirrup is drawn downward from its top-left corner,
			// using a positive height of point2d.Y − point2d2.Y.
			g.Scaled(1.0, -1.0, 0.0);
			FDraw.DrawKaiKouGuJin(g, point2d3.X - point2d2.X, point2d.Y - point2d2.Y, this._GuType);
			g.PopMatrix();
			g.SetColor(Color.Orchid);
			double num = (point2d3.X + point2d2.X) / 2.0;
			g.FillCircle(new Point3d(point2d2.X + 15.0, point2d2.Y + 15.0, 0.0), 10.0);
			g.FillCircle(new Point3d(num, point2d2.Y + 15.0, 0.0), 10.0);
			g.FillCircle(new Point3d(point2d3.X - 15.0, point2d3.Y + 15.0, 0.0), 10.0);
			// Bit 1 hides the row near the top face at point2d, which takes its label from
			// Jins[2].
			if ((this._mod & 1) == 0)
			{
				g.FillCircle(new Point3d(point2d.X + 15.0, point2d.Y - 15.0, 0.0), 10.0);
				g.FillCircle(new Point3d(num, point2d.Y - 15.0, 0.0), 10.0);
				g.FillCircle(new Point3d(point2d4.X - 15.0, point2d4.Y - 15.0, 0.0), 10.0);
			}
			// The middle bars sit halfway between −JicuH and the lower dots, e.g. JicuH 200,
			// Height 600, _bf2 40 gives (−200 − 545) / 2 = −372.5.
			double num2 = (-this.JicuH + point2d2.Y + 15.0) / 2.0;
			if ((this._mod & 2) == 0)
			{
				g.FillCircle(new Point3d(point2d.X + 15.0, num2, 0.0), 10.0);
				g.FillCircle(new Point3d(point2d4.X - 15.0, num2, 0.0), 10.0);
			}
			g.SetColor(Color.Lime);
			// Leaders drop 150 from the lower dots, and that label uses alignment 10 instead of 2
			// because the text hangs below its line.
			g.DrawLine(point2d2.X + 15.0, point2d2.Y + 15.0, point2d2.X + 15.0 + 50.0, point2d2.Y + 15.0 - 150.0);
			g.DrawLine(num, point2d2.Y + 15.0, num + 50.0, point2d2.Y + 15.0 - 150.0);
			g.DrawLine(point2d3.X - 15.0, point2d2.Y + 15.0, point2d3.X - 15.0 + 50.0, point2d2.Y + 15.0 - 150.0);
			g.DrawLine(point2d2.X + 15.0 + 50.0, point2d2.Y + 15.0 - 150.0, point2d3.X - 15.0 + 250.0, point2d2.Y + 15.0 - 150.0);
			g.EditText(2);
			g.DrawString(this.Jins[0]._jb.RepString, new Point3d(point2d3.X - 15.0 + 250.0, point2d2.Y + 15.0 - 155.0, 0.0), 100.0, 0.0, 0.7, 10);
			if ((this._mod & 1) == 0)
			{
				// The leaders here drop 50, and the label for Jins[2] sits 55 below their ends.
				g.DrawLine(point2d.X + 15.0, point2d.Y - 15.0, point2d.X + 15.0 + 50.0, point2d.Y - 15.0 - 50.0);
				g.DrawLine(num, point2d.Y - 15.0, num + 50.0, point2d.Y - 15.0 - 50.0);
				g.DrawLine(point2d4.X - 15.0, point2d4.Y - 15.0, point2d4.X - 15.0 + 50.0, point2d4.Y - 15.0 - 50.0);
				g.DrawLine(point2d.X + 15.0 + 50.0, point2d.Y - 15.0 - 50.0, point2d4.X - 15.0 + 250.0, point2d4.Y - 15.0 - 50.0);
				g.EditText(3);
				g.DrawString(this.Jins[2]._jb.RepString, new Point3d(point2d4.X - 15.0 + 250.0, point2d4.Y - 15.0 - 55.0, 0.0), 100.0, 0.0, 0.7, 10);
			}
			if ((this._mod & 2) == 0)
			{
				g.DrawLine(point2d.X + 15.0, num2, point2d4.X + 500.0, num2);
				g.EditText(4);
				g.DrawString(this.Jins[1]._jb.RepString, new Point3d(point2d4.X + 500.0, num2 + 5.0, 0.0), 100.0, 0.0, 0.7, 2);
			}
			// The stirrup label sits halfway between point2d.Y and −jichuH, with its leader
			// running 500 to the left.
			num2 = (point2d.Y - (double)this.jichuH) / 2.0;
			g.DrawLine(point2d.X, num2, point2d.X - 500.0, num2);
			g.EditText(5);
			g.DrawString(this._GuJin.RepString, new Point3d(point2d.X - 500.0, num2 + 5.0, 0.0), 100.0, 0.0, 0.7, 0);
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal override void GetGripPo(List<Grip> gs, Entity e)
		{
			// The stirrup grip sits 25 above the section's mid-width, the mirror of the lower
			// beam's grip.
			gs.Add(new GujinEndGrip(e, new Point3d((double)(this.QW / 2), 25.0, 0.0), 0));
			// Selection grips start at half of −JicuH plus 30 and stack 65 lower for the second
			// one.
			double y = (double)(-this.JicuH / 2 + 30);
			double num = (double)(this.QW + 400);
			if ((this._mod & 2) > 0)
			{
				gs.Add(new GujinSeleGrip(e, new Point3d(num, y, 0.0), 1, StringPool.Get(32870)));
			}
			if ((this._mod & 1) > 0)
			{
				gs.Add(new GujinSeleGrip(e, new Point3d(num, y - 65.0, 0.0), 2, StringPool.Get(32878)));
			}
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal override void MoveGripPo(Grip g, Vector3d offset)
		{
			int num = (int)g.Data;
			if (num != 0)
			{
				if (num == 1)
				{
					// Grip 1 keeps only bit 1, so the middle row reappears.
					this._mod &= 1;
					return;
				}
				if (num != 2)
				{
					return;
				}
				// Grip 2 keeps only bit 2, so the row near the top face reappears.
				this._mod &= 2;
				return;
			}
			else
			{
				// The grip's id becomes the stirrup shape, and id 5 is stored as 100.
				this._GuType = (byte)((GujinEndGrip)g)._id;
				if (this._GuType == 5)
				{
					this._GuType = 100;
					return;
				}
			}
		}
		
		[MethodImpl(MethodImplOptions.NoInlining)]
		public UpperBeam_1()
		{
			this.Lagou = (LagouJJ)StringPool.Get(32886);
			this._GuJin = (JB_ZJ_JJ)StringPool.Get(32910);
			// Starts with stirrup shape 4 and all rows shown, since _mod is 0.
			this._GuType = 4;
		}
		
		private LagouJJ Lagou;
		
		private JB_ZJ_JJ _GuJin;
		
		private byte _GuType;
		
		/// <summary>
		/// Bit 1 hides the row near the top face and bit 2 hides the middle row.
		/// </summary>
		private byte _mod;
		
	}
}
