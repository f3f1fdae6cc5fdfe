/*
 * A WinForms control that renders a list of entities through an OpenGL context made from its
 * window handle. Draw is the only render path: it sets up the frame, lighting, a red axis cross
 * and the StartDraw callback, then draws the entities, shifted by OriginPoint. In speed-up mode
 * the entities are compiled once into a display list. Every change to the entity list or the mode
 * calls Created, which deletes that list so the next Draw rebuilds it. Mouse input edits the
 * context's model matrix and zoom factor, then redraws at once.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using Grand;

namespace Snow
{
    public class SnowDraw3D : UserControl
    {
        /// <summary>
        /// Made in the constructor from this.Handle; Dispose clears it, and most members use it
        /// without a null check.
        /// </summary>
        internal Context mContext;
        // draw display list
        uint DrawID;
        bool mIsSpeedUp;


        /// <summary>
        /// Translation applied to every entity in Draw; AutoAdapt sets it to the negated model
        /// centre.
        /// </summary>
        Vector3d OriginPoint = new Vector3d();

        /// <summary>
        /// Invoked on every Draw with the frame's Geometry, after the axis cross and before the
        /// entities are translated.
        /// </summary>
        public Action<Geometry> StartDraw;
        
        /// <summary>
        /// Last mouse position, used as the reference for rotation and pan deltas.
        /// </summary>
        protected Point mousePoint;
        protected List<Entity> EntityS;

        private System.ComponentModel.Container components;

        public SnowDraw3D()
        {
            InitializeComponent();
            EntityS = new List<Entity>();
            StartDraw = null;
            mContext = new Context(this.Handle);
        }

        protected override void Dispose(bool disposing)
        {
            // The display list is deleted while the context still exists, since Created needs it
            // to make itself current.
            if (mContext!=null)
            {
                Created(null);
                mContext.Dispose();
                mContext = null;
            }
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected void InitLights()
        {
            GL.glEnable(GL.GL_LIGHTING);
            GL.glEnable(GL.GL_LIGHT0);
            float[] ambient = new float[] { 1.0f, 1.0f, 1.0f, 1.0f };
            float[] diffuse = new float[] { 0.9f, 0.9f, 0.9f, 1.0f };
            float[] specular = new float[] { 1.0f, 1.0f, 1.0f, 1.0f };

            GL.glLightfv(GL.GL_LIGHT0, GL.GL_AMBIENT, ambient);
            GL.glLightfv(GL.GL_LIGHT0, GL.GL_DIFFUSE, diffuse);
            GL.glLightfv(GL.GL_LIGHT0, GL.GL_SPECULAR, specular);
            // A fourth component of 0 makes GL_LIGHT0 a directional light shining along (1,1,-1),
            // not a point light.
            float[] position = new float[] { 1, 1, -1, 0f };
            GL.glLightfv(GL.GL_LIGHT0, GL.GL_POSITION, position);
            GL.glEnable(GL.GL_LIGHT0);
        }

        public bool IsSpeedUp
        { get { return mIsSpeedUp; }
            // Changing the mode discards any compiled list; IsSpeedUp off skips the list, while
            // switching it on compiles a fresh one in the next Draw.
            set {
                if (mIsSpeedUp != value)
                {
                    mIsSpeedUp = value;
                    Created(null);
                }
            }
        }

        private Point3d GetPoint(Point pt)
        {
            return mContext.GetPoint(ClientRectangle, pt);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // SnowDraw3D
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "SnowDraw3D";
            this.Load += new System.EventHandler(this.SnowDraw3D_Load);
            this.ResumeLayout(false);

        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Draw();

            base.OnPaint(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            Point p = e.Location;

            mousePoint = p; ;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // Left drag rotates one degree per pixel: horizontal motion about Y and vertical
            // motion about X, with screen Y flipped so upward motion is positive.
            if (e.Button == MouseButtons.Left)
            {
                int x = e.X - mousePoint.X;
                int y = mousePoint.Y - e.Y;
                Point p = e.Location;
                
                mousePoint = p;
                mContext.modelMatrax.RotatedMyY(-(x) * (Math.PI / 180));//旋转点是选的画面中心点
                mContext.modelMatrax.RotatedMyX(y * (Math.PI / 180));
                Draw();
            }
            if (e.Button == MouseButtons.Middle)
            {
                int x = e.X - mousePoint.X;
                int y = mousePoint.Y - e.Y;
                // Pan only starts once the cursor has moved 3 pixels on some axis; mousePoint is
                // kept until then, so small moves add up instead of being lost.
                if (Math.Abs(x)>=3 || Math.Abs(y)>=3)
                {
                    Point p = e.Location;

                    mousePoint = p;
                    // ZoomNum turns pixels into model units for the pan distance.
                    mContext.modelMatrax.Move(mContext.ZoomNum * x, mContext.ZoomNum * y, 0);
                    Draw();
                }
                
            }
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            Rectangle rect= ClientRectangle;
            // Offset of the cursor from the client centre in model units, with Y flipped so up is
            // positive.
            double movex = mContext.ZoomNum * (e.X - rect.Width / 2.0);
            double movey = mContext.ZoomNum * ((double)rect.Height - e.Y - rect.Height / 2.0);
            double scale = 0.0;

            // Zooming in scales ZoomNum by 0.67 and moves by -0.33 of the offset, and zooming out
            // scales it by 1.5 and moves by +0.5, each move matching the change in scale. With
            // ZoomNum 2 and the cursor 100 px right of centre, movex is 200; a wheel-up gives
            // ZoomNum 1.34 and a move of -66. A zero Delta leaves scale at 0, so nothing moves.
            if (e.Delta>0)
            {
                mContext.ZoomNum *= (float)0.67;
                scale = -0.33f;
            }
            else
                if (e.Delta < 0)
                {
                    mContext.ZoomNum *= (float)1.5;
                    scale = 0.5f;
                }
            mContext.modelMatrax.Move(movex * scale , movey * scale, 0);
            Draw();

            base.OnMouseWheel(e);
        }

        protected virtual void OnClosed(EventArgs e)
        {
        }
        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
           if(e.Button == MouseButtons.Middle)
           {
               ShowAll();
           }
           
        }
        private void SnowDraw3D_Load(object sender, EventArgs e)
        {

        }

        public void Draw()
        {
            Geometry g;

            Rectangle rect = ClientRectangle;
            // A zero-sized client area, as when minimized, skips the frame entirely.
            if (rect.Width < 1 || ClientRectangle.Height < 1) return;
            mContext.Start3D(this.ClientRectangle);

            InitLights();
            g = new Geometry(mContext,null);
            // Negates Z for this frame.
            g.Scaled(1, 1, -1);
            g.is3D = true;
            g.SetColor(255, 0, 0);
            GL.glBegin(GL.GL_LINES);
            GL.glVertex2d(0, -20);
            GL.glVertex2d(0, 20);

            GL.glVertex2d(-20, 0);
            GL.glVertex2d(20, 0);
            GL.glEnd();
            if (StartDraw!=null)
            {
                StartDraw(g);
            }
            GL.glPushMatrix(); 
            GL.glTranslated(OriginPoint.X, OriginPoint.Y, OriginPoint.Z);
            if (IsSpeedUp)
            {
                // The list records each visible entity's colour and drawing as they are at compile
                // time; later changes to Hidden, Color or geometry show only after Created
                // discards the list.
                if (DrawID == 0)
                {
                    DrawID = GL.glGenLists(1);
                    if (DrawID != 0)
                    {

                        GL.glNewList(DrawID, GL.GL_COMPILE);
                        foreach (Entity e in EntityS)
                        {
                            if (!e.Hidden)
                            {
                                g.SetColor(e.Color);
                                e.Draw(g);
                            }
                        }
                        GL.glEndList();
                    }
                }
                // Runs after the list is compiled and also on later frames that reuse it.
                GL.glCallList(DrawID);
            }
            else
                foreach (Entity e in EntityS)
                {
                    if (!e.Hidden)
                    {
                        g.SetColor(e.Color);
                        e.Draw(g);
                    }
                }
            GL.glPopMatrix();
            
            
            mContext.End3D();
        }

        /// <summary>
        /// 设置显示长度
        /// </summary>
        public void SetShow(double len)
        {
            // Symmetric depth range from -len to +len around the view.
            mContext.Near = -len;
            mContext.Far = len;
        }
        /// <summary>
        /// 模型矩阵
        /// </summary>
        public void ModelMatrax(Matrax3d m)
        {
            mContext.modelMatrax = m;
        }

        /// <summary>
        /// 增加新的模型
        /// </summary>
        public void AddEntity(Entity e)
        {
            // Gives the entity this control through setDoc before adding it; the view is not
            // repainted until the next Draw.
            e.setDoc(this);
            EntityS.Add(e);
            Created(null);
        }
        /// <summary>
        /// 添加多个模型
        /// </summary>
        public void AddEntityS(IList<Entity> es)
        {
            foreach (Entity e in es)
            {
                e.setDoc(this);
                EntityS.Add(e);
            }
            Created(null);
        }
        /// <summary>
        /// 移除模型
        /// </summary>
        public void Remove(Entity e)
        {
            EntityS.Remove(e);
            Created(null);
        }
        /// <summary>
        /// 移除满足条件的模型
        /// </summary>
        /// <param name="F">判断条件，为null是移除所有</param>
        public void RemoveAll(Func<Entity, bool> F)
        {
            for (int i = 0; i < EntityS.Count; i++)
            {
                // A null predicate removes every entity.
                if (F == null || F(EntityS[i]))
                {
                    EntityS[i].setDoc(null);
                    EntityS.RemoveAt(i);
                    // Steps back after RemoveAt so the element that moved into slot i is tested
                    // too.
                    i--;
                }
            }
            Created(null);
        }
        /// <summary>
        /// 模型的数量
        /// </summary>
        public int Count()
        {
            return EntityS.Count;
        }

        /// <summary>
        /// 删除已生成的显示列表，下次绘制时重新生成
        /// </summary>
        public void Created(Entity ent)
        {
            if (DrawID!=0)
            {
                // The context is made current before glDeleteLists because GL calls act on the
                // current context.
                mContext.CreateContext();
                mContext.MakeCurrent();
                GL.glDeleteLists(DrawID,1);
                DrawID=0;
            }
        }

        public void ForEach(Action<Entity> F)
        {
            foreach (Entity e in EntityS)
            {
                F(e);
            }
        }
        /// <summary>
        /// 将当前屏幕视角转化为指定视角,值必须为1-4,分别对应着屏幕的四个象限
        /// </summary>
        /// <param name="i">视图象限</param>
        public void View(int i)
        {
            // Starts from Matrax3d.Normal, then turns about Z and tilts 45 degrees about X. Values
            // 1, 2, 3 and 4 turn by 45, 135, -135 and -45 degrees. Any other value leaves the
            // plain Normal matrix.
            mContext.modelMatrax = Matrax3d.Normal;
            i--;
            if (i == 3)
            {
                Matrax3d m = Matrax3d.CreateRotateZ(-Math.PI / 4);
                mContext.modelMatrax = mContext.modelMatrax * m;
                mContext.modelMatrax.RotatedMyX(Math.PI / 4);
            }
            if(i==0)
            {
                Matrax3d m = Matrax3d.CreateRotateZ(Math.PI / 4);
                mContext.modelMatrax = mContext.modelMatrax * m;
                mContext.modelMatrax.RotatedMyX(Math.PI / 4);
            }
            if (i == 1)
            {
                Matrax3d m = Matrax3d.CreateRotateZ(Math.PI *3/4);
                mContext.modelMatrax = mContext.modelMatrax * m;
                mContext.modelMatrax.RotatedMyX(Math.PI / 4);
            }
            if (i == 2)
            {
                Matrax3d m = Matrax3d.CreateRotateZ(-Math.PI *3/ 4);
                mContext.modelMatrax = mContext.modelMatrax * m;
                mContext.modelMatrax.RotatedMyX(Math.PI / 4);
            }
            Draw();
        }
        /// <summary>
        /// 显示指定范围的模型
        /// </summary>
        /// <param name="sp">区域左下角</param>
        /// <param name="ep">区域右上角</param>
        public void Show(Point3d sp, Point3d ep)
        {
            Bound3d new_in = new Bound3d(sp, ep);
            System.Drawing.Rectangle rect = ClientRectangle;

            // ZoomNum becomes the larger of the units-per-pixel ratios, so the region plus a
            // 100-unit margin fits both axes. A 900 x 150 region in a 500 x 250 control gives
            // 1000/500 = 2 and 250/250 = 1, so ZoomNum is 2.
            double dleteX = (new_in.XSize + 100 )/ rect.Width;

            double dleteY = (new_in.YSize + 100) / rect.Height;
            Point3d p = new_in.CorePoint();
            mContext.ZoomNum = dleteX > dleteY ? dleteX : dleteY;
            // Replaces the whole model matrix, dropping any rotation, with a translation that
            // moves the region's centre to the origin in X and Y; Z is not shifted.
            Matrax3d dleteMatrax = new Matrax3d(1, 0, 0, -p.X, 
                0, 1, 0, -p.Y,
                0, 0, 1, 0,
                0, 0, 0, 1);

            mContext.modelMatrax = dleteMatrax;

            Draw();
        }
        /// <summary>
        /// 显示模型到一个纯视图
        /// </summary>
        public void ShowAll()
        {
            if (EntityS.Count == 0) return;
            GeometryRegion gr = new GeometryRegion(null, true);
            foreach (Entity e in EntityS)
            {

                // Entities of type UnknownEntity are left out of the measured extent.
                if (e.GetType() == typeof(UnknownEntity)) continue;

                e.Draw(gr);
            }
              
                // OriginPoint is added because Draw shifts entities by it, so the framed region
                // matches where they appear.
                Point3d spt = gr.Bound.LBPoint+OriginPoint;
                Point3d ept = gr.Bound.RTPoint + OriginPoint;
                Show(ept, spt);
        }
        /// <summary>
        /// 自动计算缩放点和投影缩放倍数
        /// </summary>
        public void AutoAdapt()
        {
            if (EntityS.Count == 0) return;
            // Unlike ShowAll, this measures every entity, UnknownEntity included.
            GeometryRegion gr = new GeometryRegion(null,false);
            foreach (Entity e in EntityS)
            {
                e.Draw(gr);
            }
            Bound3d newB = gr.Bound;
            if (newB.IsEmpty) return;
            // The box's diagonal length sets the depth range, so any point of the model stays
            // within -len..len of its centre after recentring.
            double shift = (newB.LBPoint-newB.RTPoint).Length();
            SetShow(shift);
            Point3d p = newB.CorePoint();
            // Moves the model's centre onto the origin at draw time. Neither this method nor
            // SetShow redraws.
            OriginPoint = new Vector3d(-p.X,-p.Y,-p.Z);
        }
    }
}
