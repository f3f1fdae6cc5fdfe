/*
 * Shows a pop-up list of values, one text row per item, and reports the item the user picks for a
 * given cell column and row. SetData loads the items through DataSource, which sizes the control
 * to fit them, and records which item holds the cell's current value. Pressing the mouse
 * highlights the row under the pointer. Releasing it raises VelueSelect only when the highlighted
 * item differs from the recorded one, and then hides the list.
 */
namespace EControls
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    public class ComboListEdit : UserControl
    {
        #region 委托及其事件声明

        public delegate void EventVelueSelect(int col, int row, object value);

        public event EventVelueSelect VelueSelect;
        #endregion

        #region Fields

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Items shown one per row, in array order.
        /// </summary>
        private object[] mDatas;

        /// <summary>
        /// mSelect is the highlighted row and mPick the row holding the cell's value on entry; -1
        /// in either means none.
        /// </summary>
        private int mSelect = 0;
        private int mPick = 0;

        private int mRow = 0;
        private int mCol = 0;
        #endregion

        #region .Ctor

        /// <summary>
        /// 构造
        /// </summary>
        public ComboListEdit()
        {
            // This call is required by the Windows.Forms Designer.
            this.InitializeComponent();
            this.BorderStyle = BorderStyle.FixedSingle;
        }
        #endregion

        #region 方法

        /// <summary>
        /// 初始值
        /// </summary>
        public void SetData(object[] vs, int col, int row, object v)
        {
            this.DataSource = vs;
            this.mRow = row;
            this.mCol = col;
            if (vs != null && vs.Length > 0 && v != null)
            {
                this.mSelect = 0;
                for (int ii = 0; ii < mDatas.Length; ii++)
                {
                    // Compares with ==, which on object is reference equality, so an equal but
                    // separately boxed value is not found.
                    if (this.mDatas[ii] == v)
                    {
                        this.mPick = this.mSelect = ii;
                        return;
                    }
                }
                // When v is not found, row 0 stays highlighted and no row holds the initial value.
                this.mPick = -1;
                return;
            }

            // With no items or a null value nothing is highlighted, and any row the user then
            // picks counts as a change.
            this.mPick = this.mSelect = -1;
        }

        /// <summary>
        /// 设置数据
        /// </summary>
        public object[] DataSource
        {
            set
            {
                this.mDatas = value;
                if (this.mDatas != null)
                {
                    using (Graphics g = this.CreateGraphics())
                    {
                        // Every row is as tall as the letter "A" measured in the current font; for
                        // example, 5 items with 12 px rows make the control 61 px tall.
                        SizeF f = g.MeasureString("A", this.Font);
                        this.Height = (int)(f.Height * this.mDatas.Length) + 1;
                        // The width starts from one letter's width and grows to the widest item
                        // string.
                        float maxWidth = (float)f.Width;
                        for (int i = 0; i < this.mDatas.Length; i++)
                        {
                            f = g.MeasureString(this.mDatas[i].ToString(), this.Font);
                            maxWidth = Math.Max(maxWidth, f.Width);
                        }
                        this.Width = (int)maxWidth;
                    }
                }
                this.Invalidate();
            }
        }

        /// <summary>
        /// 绘图
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (this.mDatas == null)
            {
                return;
            }

            Graphics g = e.Graphics;
            g.Clear(Color.White);
            int itemCount = this.mDatas.Length;
            SizeF f = g.MeasureString("A", this.Font);
            float top = 0;

            for (int i = 0; i < itemCount; i++)
            {
                if (i == this.mSelect)
                {
                    // Row heights here must match those in OnMouseDown and DataSource, or the
                    // highlight drifts away from the text.
                    g.FillRectangle(Brushes.PowderBlue, new RectangleF(0, top, this.Width, f.Height));
                }
                g.DrawString(mDatas[i].ToString(), this.Font, Brushes.Black, 0, top);
                top += f.Height;
            }
        }

        /// <summary>
        /// 鼠标落下
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (this.mDatas == null || this.mDatas.Length == 0)
            {
                return;
            }

            using (Graphics g = this.CreateGraphics())
            {
                SizeF f = g.MeasureString("A", this.Font);
                // top is the bottom edge of row i: with 12 px rows, a press at Y = 30 passes rows
                // 0 and 1 (12, 24) and selects row 2 (30 < 36). A press below the last row leaves
                // the selection unchanged.
                float top = f.Height;

                for (int i = 0; i < this.mDatas.Length; i++)
                {
                    if (e.Y < top)
                    {
                        this.mSelect = i;
                        this.Invalidate();
                        break;
                    }
                    top += f.Height;
                }
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            this.SetValue();
            this.Visible = false;
        }

        /// <summary>
        /// Hides the list after the default handling, so clicking elsewhere closes it without
        /// raising VelueSelect.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            if (m.Msg == 0x008 && this.Visible) //松开失去焦点之后WM_KILLFOCUS
            {
                this.Visible = false;
            }
        }

        private void SetValue()
        {
            // For example, with mPick 2, releasing on row 2 raises nothing, while with mPick -1
            // any hit row is reported.
            if (this.mSelect != -1 && this.mSelect != this.mPick)
            {
                if (this.VelueSelect != null)
                {
                    this.VelueSelect(this.mCol, this.mRow, this.mDatas[this.mSelect]);
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // ComboListEdit
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange;
            this.Name = "ComboListEdit";
            this.ResumeLayout(false);

        }

        #endregion
    }
}
