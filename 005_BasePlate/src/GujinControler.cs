/*
 * Defines three clickable grips, each drawn around its grip Point and hit-tested against screen
 * positions. ButtonGrip opens a modal ProtectForm on its data object. GujinSeleGrip and
 * GujinEndGrip report a chosen option to the owning entity by calling MoveGripPoints with the
 * option number in both X and Y of the offset. GujinEndGrip needs two clicks: the first expands it
 * into a row of six option buttons, Pick then stores the button under the mouse in _id, and the
 * second click sends it.
 */
using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using Grand;
using Snow;

namespace BasePlate
{
    class ButtonGrip : Grip
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public ButtonGrip(Entity e, Point3d pt, object obj) : base(e, pt, obj)
        {
            base.isButton = true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Draw(Geometry g, double z)
        {
            // Draws a teal square 20·z wide, outlined and filled, with a white three-stroke zigzag
            // on top.
            g.PushMatrix();
            g.Translated(Point);
            double num = 10.0 * z;
            g.SetColor(Color.Teal);
            g.DrawLine(-num, num, num, num);
            g.DrawLine(-num, -num, num, -num);
            g.DrawLine(-num, -num, -num, num);
            g.DrawLine(num, -num, num, num);
            g.FillRectangle(new Point2d(-num, -num), num * 2.0, num * 2.0);
            g.SetColor(Color.White);
            double num2 = 5.0 * z;
            g.DrawLine(0.0, num, -num2, 0.0);
            g.DrawLine(-num2, 0.0, num2, 0.0);
            g.DrawLine(num2, 0.0, 0.0, -num);
            g.PopMatrix();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool MouseDown(Point mpt, Point gpt)
        {
            // Opens the form modally and blocks until it closes; Data must be a LowerBeamBase or
            // the cast throws.
            ProtectForm protectForm = new ProtectForm((LowerBeamBase)base.Data);
            protectForm.ShowDialog();
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool Pick(Point mpt, Point gpt)
        {
            // The hit area is 21 pixels square, centred on the grip.
            return Math.Abs(mpt.X - gpt.X) < 11 && Math.Abs(mpt.Y - gpt.Y) < 11;
        }
    }
    class GujinEndGrip : Grip
    {
        /// <summary>
        /// Option under the mouse in the expanded row, 0 to 5, or -1 for none; Pick sets it and
        /// MouseDown sends it.
        /// </summary>
        public int _id = -1;
        /// <summary>
        /// Set by the first click, which expands the grip into the option row.
        /// </summary>
        private bool mySele;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public GujinEndGrip(Entity e, Point3d pt, object obj) : base(e, pt, obj)
        {
            base.isButton = true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Draw(Geometry g, double z)
        {
            g.PushMatrix();
            g.Translated(Point);
            g.Scaled(z, z, 1.0);
            if (mySele)
            {
                // Buttons are 20 wide at x = -70 + 24·i, so the six span -70 to 66 with 4-unit
                // gaps; the hovered one is white.
                double num = -70.0;
                for (int i = 0; i < 6; i++)
                {
                    g.SetColor((_id == i) ? Color.White : Color.Teal);
                    g.FillRectangle(new Point2d(num, -10.0), 20.0, 25.0);
                    g.SetColor(Color.Blue);
                    Point2d[] array = new Point2d[]
					{
						new Point2d(num + 5.0, -5.0),
						new Point2d(num + 5.0, 10.0),
						new Point2d(num + 15.0, 10.0),
						new Point2d(num + 15.0, -5.0)
					};
                    // Icon 4 is a closed outline around the rectangle with a short hook going into
                    // and out of its bottom-left corner.
                    if (i == 4)
                    {
                        array = new Point2d[]
						{
							new Point2d(array[0].X + 7.0, array[0].Y + 4.0),
							new Point2d(array[0].X + 3.0, array[0].Y),
							array[0],
							array[1],
							array[2],
							array[3],
							array[0],
							new Point2d(array[0].X, array[0].Y + 3.0),
							new Point2d(array[0].X + 4.0, array[0].Y + 7.0)
						};
                    }
                    else if (i < 4)
                    {
                        // Icons 0 to 3 narrow the outline by 2 on each side and add 7-unit bottom
                        // tails. The tails follow the same bits as the tp 0 to 3 tails in
                        // DrawKaiKouGuJin: bit 2 turns the start tail left and bit 1 turns the end
                        // tail right.
                        array[0].X = array[0].X + 2.0;
                        array[1].X = array[0].X;
                        array[2].X = array[2].X - 2.0;
                        array[3].X = array[2].X;
                        int num2 = ((i & 2) > 0) ? -1 : 1;
                        int num3 = ((i & 1) > 0) ? 1 : -1;
                        array = new Point2d[]
						{
							new Point2d(array[0].X + (double)(7 * num2), array[0].Y),
							array[0],
							array[1],
							array[2],
							array[3],
							new Point2d(array[3].X + (double)(7 * num3), array[3].Y)
						};
                        // Except on icon 3, the start tail and its corner point are raised by 2.
                        if (i != 3)
                        {
                            array[0].Y = array[0].Y + 2.0;
                            array[1].Y = array[1].Y + 2.0;
                        }
                    }
                    // Icon 5 keeps the plain open outline.
                    if (array != null)
                    {
                        g.DrawPolyline(array, false);
                    }
                    num += 24.0;
                }
            }
            else
            {
                // Collapsed, the grip is a single 20 by 16 teal block.
                g.SetColor(Color.Teal);
                g.FillRectangle(new Point2d(-10.0, -8.0), 20.0, 16.0);
            }
            g.PopMatrix();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool MouseDown(Point mpt, Point gpt)
        {
            // The first click only expands the row and returns false; later clicks send the
            // current _id.
            if (!mySele)
            {
                mySele = true;
                return false;
            }
            base.entity.MoveGripPoints(this, new Vector3d((double)this._id, (double)this._id, 0.0));
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool Pick(Point mpt, Point gpt)
        {
            if (mySele)
            {
                // Cleared first so that a miss leaves no stale option. The vertical band is 21
                // pixels around gpt.Y, and the slots repeat the drawing's 20-wide, 24-step layout
                // in pixels; for example, mpt.X = gpt.X - 40 falls in slot 1 (-46 to -26).
                this._id = -1;
                if (mpt.Y < gpt.Y - 10 || mpt.Y > gpt.Y + 10)
                {
                    return false;
                }
                double num = (double)gpt.X - 70.0;
                for (int i = 0; i < 6; i++)
                {
                    if ((double)mpt.X >= num && (double)mpt.X <= num + 20.0)
                    {
                        this._id = i;
                        return true;
                    }
                    num += 24.0;
                }
                return false;
            }
            // The collapsed hit area is within 9 pixels horizontally and 7 vertically, matching
            // the 20 by 16 block.
            return Math.Abs(mpt.X - gpt.X) < 10 && Math.Abs(mpt.Y - gpt.Y) < 8;
        }
    }
    class GujinSeleGrip : Grip
    {
        /// <summary>
        /// Never changed by this class, so the value sent is whatever the creator assigns, -1 by
        /// default.
        /// </summary>
        public int _id = -1;
        private string Text = "";

        [MethodImpl(MethodImplOptions.NoInlining)]
        public GujinSeleGrip(Entity e, Point3d pt, object obj, string ts) : base(e, pt, obj)
        {
            base.isButton = true;
            Text = ts;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Draw(Geometry g, double z)
        {
            g.PushMatrix();
            g.Translated(Point);
            g.Scaled(z, z, 1.0);
            g.SetColor(Color.Teal);
            g.FillRectangle(new Point2d(-6.0, -6.0), 12.0, 12.0);
            g.DrawString(Text, new Point3d(12.0, 0.0, 0.0), 13.0, 0.0, 0.7, 4);
            g.PopMatrix();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool MouseDown(Point mpt, Point gpt)
        {
            // Every click sends _id; no selection state is kept.
            base.entity.MoveGripPoints(this, new Vector3d((double)this._id, (double)this._id, 0.0));
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool Pick(Point mpt, Point gpt)
        {
            return Math.Abs(mpt.X - gpt.X) < 10 && Math.Abs(mpt.Y - gpt.Y) < 10;
        }
    }
}
