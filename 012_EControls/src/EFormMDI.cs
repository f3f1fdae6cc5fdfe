/*
 * Hosts child forms as borderless, non-top-level windows inside panel1 and draws a tab strip above
 * them, one tab per form. The current or hovered tab shows a close cross, and a button at the
 * right edge lists all hosted forms in a context menu. FORMS keeps the tab order and _CurrentForm
 * the form brought to the front; AddForm, tab presses, menu choices and closing a form all change
 * these two, and each change repaints the strip. Paint, mouse-down and click each rebuild the same
 * tab layout from the measured titles, so no tab position is stored; only the close box pressed on
 * mouse-down is kept, in ClsseBox, for the click that follows. Tabs that would run past the strip
 * width less 20 px are neither drawn nor hit, and FistDarw moves the current form to the front of
 * the list when its tab would be one of them.
 */
namespace EControls
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Reflection;
    using System.Windows.Forms;

    public class EFormMDI : UserControl
    {
        /// <summary>
        /// These drawing resources are static and shared by every instance; Pen_3 has its colour
        /// reset on each paint.
        /// </summary>
        private static readonly HatchBrush Brush_A = new HatchBrush(HatchStyle.Percent20, Color.FromArgb(63, 83, 106), Color.FromArgb(43, 60, 89));

        private static readonly SolidBrush Brush_B = new SolidBrush(Color.FromArgb(120, Color.Yellow));

        private static readonly SolidBrush Brush_C = new SolidBrush(Color.FromArgb(120, Color.White));

        private static readonly Font Font12 = new Font("宋体", 12);

        private static readonly Font Font9 = new Font("宋体", 9);

        private static readonly Pen Pen_1 = new Pen(Color.White, 1.5f);

        private static readonly Pen Pen_2 = new Pen(Color.Black, 1.5f);

        private static readonly Pen Pen_3 = new Pen(Color.Black, 1);

        private static readonly Pen Pen_4 = new Pen(Color.Yellow, 1.5f);

        private Form _CurrentForm;

        /// <summary>
        /// Close box under the pointer at the last mouse-down; a click closes a tab only if it
        /// lands in this same box.
        /// </summary>
        private Rectangle ClsseBox;

        private IContainer components;

        /// <summary>
        /// Hosted forms in tab order, left to right.
        /// </summary>
        private List<Form> FORMS = new List<Form>();

        /// <summary>
        /// (-100, -100) lies outside the control and stands for "pointer not over the strip", so no
        /// tab shows hover.
        /// </summary>
        private Point MousePoint = new Point(-100, -100);

        private Panel panel1;

        /// <summary>
        /// 构造函数
        /// </summary>
        public EFormMDI()
        {

            InitializeComponent();
        }

        public Form CurrentForm
        {
            get { return _CurrentForm; }
        }

        /// <summary>
        /// 增加子窗口
        /// </summary>
        /// <param name="f"></param>
        public void AddForm(Form f)
        {
            if (f == null || f.IsDisposed)
            {
                return;
            }

            // Adding the current form again does nothing; adding another already-hosted form only
            // switches to it.
            if (f.Equals(this._CurrentForm))
            {
                return;
            }
            else if (this.FORMS.Contains(f))
            {
                this.SetCurrentForm(f);
                this.Invalidate(false);
                return;
            }

            // Turns the form into a child control of panel1 so it can be embedded under the strip.
            f.TopLevel = false;
            f.FormBorderStyle = FormBorderStyle.None;
            f.Parent = this.panel1;
            this.FORMS.Add(f);
            // The handler removes the form from the tabs when it closes and picks a new current
            // form.
            f.FormClosed += new FormClosedEventHandler(this.Form_Closed);

            // A new form is maximized within panel1; forms selected later are sized to panel1 in
            // the normal state by SetCurrentForm.
            f.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            f.Show();

            this._CurrentForm = f;
            this.Invalidate(false);
        }

        /// <summary>
        /// 设置当前窗口
        /// </summary>
        /// <param name="f"></param>
        private void SetCurrentForm(Form f)
        {
            f.WindowState = System.Windows.Forms.FormWindowState.Normal;
            f.Size = this.panel1.Size;
            this._CurrentForm = f;
            // BringToFront changes panel1's z-order so this form covers the other hosted forms.
            f.BringToFront();
        }


        /// <summary>
        /// 改变尺寸
        /// </summary>
        /// <param name="e"></param>
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);

            if (Font12 == null)
            {
                return;
            }
            Graphics g = this.CreateGraphics();
            // The strip is one Font12 line tall plus 13 px of padding, and panel1 fills the rest
            // of the control below it.
            SizeF sizef = g.MeasureString("A", Font12);
            g.Dispose();

            this.panel1.Left = 0;
            this.panel1.Width = this.Width;
            this.panel1.Top = (int)sizef.Height + 13;
            this.panel1.Height = this.Height - this.panel1.Top;

            // Only the current form is resized here; the others take the new size when
            // SetCurrentForm next selects them.
            if (this._CurrentForm != null)
            {
                this._CurrentForm.WindowState = System.Windows.Forms.FormWindowState.Normal;
                this._CurrentForm.Size = this.panel1.Size;
            }
        }
        /// <summary>
        /// 绘图
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            this.Draw(e.Graphics);
        }

        private void FistDarw(Graphics g)
        {
            // width sums the tabs to the left of the current one, each its title width plus 10 px.
            float width = 0;
            for (int i = 0; i < FORMS.Count; i++)
            {
                // Only as many tabs as panel1 has child controls are laid out; the same guard
                // appears in every layout loop.
                if (i >= this.panel1.Controls.Count)
                {
                    return;
                }
                Form f = FORMS[i];
                SizeF sizef = g.MeasureString(f.Text, Font12);
                sizef.Width += 10;
                if (f.Equals(this._CurrentForm))
                {
                    // For example, on a 300 px strip with tabs 120, 120 and 100 px wide and the
                    // third current, 240 + 100 > 280. The current form moves to the front and is
                    // drawn first on this same paint.
                    if (width + sizef.Width > this.Width - 20 && i > 0)
                    {
                        this.FORMS.Remove(this._CurrentForm);
                        this.FORMS.Insert(0, this._CurrentForm);
                        return;
                    }
                    break;
                }
                else
                {
                    width += sizef.Width;
                }
            }
        }

        /// <summary>
        /// 画图
        /// </summary>
        /// <param name="e"></param>
        protected void Draw(Graphics e)
        {
            Graphics g = e;
            // Runs first so that the loop below lays out the reordered list.
            this.FistDarw(g);
            SizeF sizef = g.MeasureString("A", Font12);
            // Paints the strip background, then a 4 px translucent yellow bar along its bottom
            // edge.
            g.FillRectangle(Brush_A, 0, 0, this.Width, sizef.Height + 12);
            g.FillRectangle(Brush_B, 0, sizef.Height + 8, this.Width, 4);
            float width = 0;

            // recty is the vertical centre of the close cross and the list chevrons: with a 16 px
            // line, 16 + 8 - 11 = 13.
            int recty = (int)sizef.Height + 8 - (int)(sizef.Height * 0.7f);
            for (int i = 0; i < FORMS.Count; i++)
            {
                if (i >= this.panel1.Controls.Count)
                {
                    break;
                }
                Form f = FORMS[i];
                sizef = g.MeasureString(f.Text, Font12);
                sizef.Width += 10;
                // Tabs that would overrun the strip are skipped. A first tab that overflows on its
                // own is stretched to the strip width less 20 px, and setting i past the end stops
                // the loop after it.
                if (width + sizef.Width > this.Width - 20)
                {
                    if (i == 0)
                    {
                        sizef.Width = this.Width - 20;
                        i = FORMS.Count;
                    }
                    else
                    {
                        break;
                    }
                }

                RectangleF rf = new RectangleF(width, 0, sizef.Width, sizef.Height + 8);
                // The close box is 12 px square, its right edge 5 px inside the tab's right edge,
                // and centred vertically on recty.
                int right = (int)rf.Right - 8;
                Rectangle clsseBox = new Rectangle(right - 9, recty - 6, 12, 12);

                // The tab highlight stops 3 px short of the yellow bar.
                rf.Height -= 3;
                Brush bush = Brushes.White;
                // The current tab gets the yellow fill and black text; any other tab under the
                // pointer gets a white fill.
                if (f.Equals(this._CurrentForm))
                {
                    bush = Brushes.Black;
                    g.FillRectangle(Brush_B, rf);
                }
                else if (rf.Contains(this.MousePoint))
                {
                    g.FillRectangle(Brush_C, rf);
                }

                if (f.Equals(this._CurrentForm) || rf.Contains(this.MousePoint))
                {
                    if (clsseBox.Contains(this.MousePoint))
                    {
                        // MouseButtons is the static Control.MouseButtons, so the box turns red
                        // while the left button is held over it.
                        if (MouseButtons == System.Windows.Forms.MouseButtons.Left)
                        {
                            g.FillRectangle(Brushes.Red, clsseBox);
                        }
                        else
                        {
                            g.FillRectangle(Brushes.White, clsseBox);
                        }
                        g.DrawRectangle(Pen_4, clsseBox);
                        g.DrawLine(Pen_2, right - 6, recty - 3, right, recty + 3);
                        g.DrawLine(Pen_2, right - 6, recty + 3, right, recty - 3);
                    }
                    else
                    {
                        g.DrawLine(Pen_1, right - 6, recty - 3, right, recty + 3);
                        g.DrawLine(Pen_1, right - 6, recty + 3, right, recty - 3);
                    }
                }
                // Titles are drawn in the smaller Font9, about 8 px below the top.
                g.DrawString(f.Text, Font9, bush, width + 2, (int)sizef.Height + 8 - sizef.Height);
                width += sizef.Width;
            }

            // Draws the list button at the right edge as two chevrons 5 px apart: white on the
            // strip, or black on a white fill when hovered. OnMouseDown tests the same rectangle.
            if (FORMS.Count > 0)
            {
                sizef = g.MeasureString("A", Font12);
                int right = this.Width - 12;
                RectangleF rf = new RectangleF(right - 7, 4, 16, sizef.Height);
                Pen_3.Color = Color.White;
                if (rf.Contains(this.MousePoint))
                {
                    g.FillRectangle(Brushes.White, rf);
                    Pen_3.Color = Color.Black;
                }
                g.DrawLines(Pen_3, new Point[] { new Point(right - 4, recty - 4), new Point(right, recty), new Point(right - 4, recty + 4) });
                right += 5;
                g.DrawLines(Pen_3, new Point[] { new Point(right - 4, recty - 4), new Point(right, recty), new Point(right - 4, recty + 4) });
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            MousePoint = e.Location;
            // Invalidate(false) repaints only this control, not the hosted forms, to show the
            // hover change.
            this.Invalidate(false);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            MousePoint = new Point(-100, -100);
            this.Invalidate(false);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Graphics g = this.CreateGraphics();
            SizeF sizef = g.MeasureString("A", Font12);
            // Same rectangle as the list button drawn in Draw: Width - 19 equals (Width - 12) - 7.
            RectangleF fximg = new RectangleF(this.Width - 19, 4, 16, sizef.Height);
            if (fximg.Contains(e.Location))
            {
                if (FORMS.Count > 0)
                {
                    // Each menu item carries its form in Tag for Menu_Click.
                    ContextMenuStrip cmenu = new ContextMenuStrip();
                    for (int i = 0; i < FORMS.Count; i++)
                    {
                        if (i >= this.panel1.Controls.Count)
                        {
                            break;
                        }
                        Form f = FORMS[i];
                        ToolStripMenuItem item = new ToolStripMenuItem(f.Text);
                        item.Tag = f;
                        item.Click += new EventHandler(this.Menu_Click);
                        item.Image = f.Icon.ToBitmap();
                        cmenu.Items.Add(item);
                    }
                    cmenu.Show(this, e.Location);
                }
                return;
            }

            float width = 0;
            for (int i = 0; i < FORMS.Count; i++)
            {
                if (i >= this.panel1.Controls.Count)
                {
                    break;
                }
                Form f = FORMS[i];
                sizef = g.MeasureString(f.Text, Font12);
                sizef.Width += 10;
                if (width + sizef.Width > this.Width - 20)
                {
                    if (i == 0)
                    {
                        sizef.Width = this.Width - 20;
                        i = FORMS.Count;
                    }
                    else
                    {
                        break;
                    }
                }
                RectangleF metrf = new RectangleF(width, 0, sizef.Width, sizef.Height + 8);
                int right = (int)metrf.Right - 8;
                // Hit tests use MousePoint, the last position from OnMouseMove, not e.Location.
                int rectY = this.panel1.Top - (int)(sizef.Height * 0.7f);
                Rectangle clsseBox = new Rectangle(right - 9, rectY - 6, 12, 12);
                if (metrf.Contains(this.MousePoint))
                {
                    if (clsseBox.Contains(this.MousePoint))
                    {
                        // Remembers the pressed close box and paints at once, so the box shows red
                        // while the button is down.
                        this.ClsseBox = new Rectangle(right - 9, rectY - 6, 12, 12);
                        this.Draw(g);
                    }
                    else
                    {
                        // A press elsewhere on a tab selects its form.
                        this.SetCurrentForm(f);
                    }
                    break;
                }
                width += sizef.Width;
            }
            g.Dispose();
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            Graphics g = this.CreateGraphics();
            float width = 0;
            for (int i = 0; i < FORMS.Count; i++)
            {
                if (i >= this.panel1.Controls.Count)
                {
                    return;
                }
                Form f = FORMS[i];
                SizeF sizef = g.MeasureString(f.Text, Font12);
                sizef.Width += 10;
                if (width + sizef.Width > this.Width - 20)
                {
                    if (i == 0)
                    {
                        sizef.Width = this.Width - 20;
                        i = FORMS.Count;
                    }
                    else
                    {
                        break;
                    }
                }

                RectangleF metrf = new RectangleF(width, 0, sizef.Width, sizef.Height + 8);
                int right = (int)metrf.Right - 8;
                int rectY = this.panel1.Top - (int)(sizef.Height * 0.7f);
                Rectangle clsseBox = new Rectangle(right - 9, rectY - 6, 12, 12);
                if (metrf.Contains(this.MousePoint))
                {
                    // Closing needs the click to land in the box recorded at mouse-down, so
                    // pressing one tab's close box and releasing over another does nothing. Close
                    // raises FormClosed, which Form_Closed handles.
                    if (clsseBox.Contains(this.MousePoint) && this.ClsseBox.Contains(this.MousePoint))
                    {
                        f.Close();
                        return;
                    }
                    break;
                }

                width += sizef.Width;
            }

        }

        private void Menu_Click(object sender, EventArgs e)
        {
            ToolStripMenuItem item = (ToolStripMenuItem)sender;
            Form f = (Form)item.Tag;
            this.SetCurrentForm(f);
            this.Invalidate(false);
        }

        private void Form_Closed(object sender, FormClosedEventArgs e)
        {
            Form f = (Form)sender;
            // The index is taken before removal so a neighbour can be chosen.
            int index = this.FORMS.IndexOf(f);
            this.FORMS.Remove(f);
            if (f.Equals(this._CurrentForm))
            {
                this._CurrentForm = null;
                // The new current form is the one that slid into the closed tab's place, or the
                // new last tab when the closed one was last: in A, B, C, closing C selects B, and
                // closing A selects B as well.
                if (this.FORMS.Count > 0)
                {
                    if (index == this.FORMS.Count)
                    {
                        this.SetCurrentForm(this.FORMS[index - 1]);
                    }
                    else
                    {
                        this.SetCurrentForm(this.FORMS[index]);
                    }
                }
            }
            this.Invalidate(false);
        }



        #region 其它.....
        /// <summary>
        /// 获取属性
        /// </summary>
        /// <param name="txt"></param>
        /// <returns></returns>
        public object GetProperty(string txt)
        {
            if (this._CurrentForm == null || string.IsNullOrWhiteSpace(txt))
            {
                return null;
            }
            // Looks up a public property by name on the current form's runtime type. Returns null
            // when there is no current form, the name is blank, or the property is missing or
            // write-only.
            PropertyInfo info = this._CurrentForm.GetType().GetProperty(txt);
            if (info == null || !info.CanRead)
            {
                return null;
            }
            else
            {
                return info.GetValue(this._CurrentForm, null);
            }
        }

        protected override void Dispose(bool disposing)
        {
            // The brushes, fonts and pens are static, shared by every tab host, so they stay.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Location = new System.Drawing.Point(10, 70);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(128, 59);
            this.panel1.TabIndex = 0;
            // 
            // EFormMDI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.DoubleBuffered = true;
            this.Name = "EFormMDI";
            this.ResumeLayout(false);

        }
        #endregion
    }
}
