/*
 * Gives drawn entities editable handles and small overlay panels. A Grip holds a drawing position
 * and user data, draws itself as a grey-bordered blue square and hit-tests within 8 device units.
 * Its Move forwards the offset to the entity's own MoveGripPoints: on the entity itself when the
 * move is final, otherwise on the object returned by entity.Copy(), which is kept in entity2. A
 * GripPanel is a fixed-size rectangle anchored at a drawing point and shifted by its Alignment
 * bits. Its internal draw and mouse entry points call protected virtual hooks that subclasses
 * override. Through doc it changes the selection, rebuilds grips and records a RevokeModify taken
 * between StartEdit and EndEdit.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grand;

namespace Snow
{
    /// <summary>控制点</summary>
    public class Grip
    {
        public Grand.Point3d Point;
        public object Data;
        public bool isButton;
        public Entity entity;
        /// <summary>
        /// Holds the result of entity.Copy() made by a non-final Move; only that object receives
        /// the offset, and entity is not moved.
        /// </summary>
        internal Entity entity2;

        /// <summary>
        /// Last offset passed to Move while an entity was set; read through V.
        /// </summary>
        private Grand.Vector3d _V;

        /// <summary>获取控制点的移动量</summary>
        public Grand.Vector3d V { get { return _V; } }

        /// <summary>
        /// Reset to false by every Move that has an entity; the write-only Cancel property is the
        /// public way to set it.
        /// </summary>
        internal bool _Cancel;
        /// <summary>取消控制(文字编辑)</summary>
        public bool Cancel { set { _Cancel = value; } }

        /// <summary>移动控制点时隐藏实体</summary>
        protected bool HideEntity;
        /// <summary>控制点移动时的回掉函数 实体 自身 控制量 返回true重绘图像</summary>
        public Func<Entity, Grip, Grand.Vector3d, bool> MoveGripPoints;
        /// <summary>文字输入的函数回掉 实体 自身 当前字符串和位置 返回是否修改 影响重绘前后文字显示样式</summary>
        public Func<Entity, Grip, string, Point3d, bool> InputString;

        internal bool GetHideEntity { get { return HideEntity; } }

        [Obsolete]
        public Grip(Entity e, Grand.Point3d pt, object obj)
        {
            Point = pt;
            entity = e;
            this.Data = obj;
            this.MoveGripPoints = null;
            this.isButton = false;
        }
        /// <summary>
        /// Leaves entity null, so Move returns at once until entity is assigned.
        /// </summary>
        public Grip(Grand.Point3d pt, object obj)
        {
            Point = pt;
            entity = null;
            this.Data = obj;
            this.MoveGripPoints = null;
            this.isButton = false;
        }
        public Grip(Grand.Point2d pt, object obj)
        {
            Point = pt.To3d();
            entity = null;
            this.Data = obj;
            this.MoveGripPoints = null;
            this.isButton = false;
        }

        /// <summary>
        /// With isok true, v goes to the real entity; with false, each call gets a fresh object
        /// from entity.Copy() and moves only that, so v applies to that new object and is not added
        /// to an earlier one.
        /// </summary>
        internal void Move(Grand.Vector3d v, bool isok)
        {
            if (entity == null) return;
            _V = v;
            this.Cancel = false;
            if (isok)
            {
                entity.MoveGripPoints(this, v);
            }
            else
            {
                entity2 = entity.Copy();
                entity2.MoveGripPoints(this, v);
            }
        }

        /// <summary>
        /// Draws a grey square of half-width 6·z and then a blue one of half-width 5·z over it, so
        /// the grey shows as a border of width z; with z = 0.5 the squares are 6 and 5 units
        /// across.
        /// </summary>
        public virtual void Draw(Geometry g, double z)
        {
            double u = 6 * z;
            g.SetColor((byte)91, (byte)91, (byte)91);
            GL.glBegin(GL.GL_QUADS);
            GL.glVertex2d(Point.X - u, Point.Y - u);
            GL.glVertex2d(Point.X - u, Point.Y + u);
            GL.glVertex2d(Point.X + u, Point.Y + u);
            GL.glVertex2d(Point.X + u, Point.Y - u);
            GL.glEnd();

            u = 5 * z;
            g.SetColor((byte)0, (byte)127, (byte)255);
            GL.glBegin(GL.GL_QUADS);
            GL.glVertex2d(Point.X - u, Point.Y - u);
            GL.glVertex2d(Point.X - u, Point.Y + u);
            GL.glVertex2d(Point.X + u, Point.Y + u);
            GL.glVertex2d(Point.X + u, Point.Y - u);
            GL.glEnd();
        }

        public virtual void SelectDraw(Geometry g, double z)
        { }

        /// <summary>鼠标按下事件</summary>
        /// <param name="mpt">设备坐标</param>
        /// <param name="gpt">Grip的设备坐标位置</param>
        /// <returns>表示编辑开始,是否可移动</returns>
        public virtual bool MouseDown(Point mpt, Point gpt) { return false; }
        /// <summary>鼠标移动事件</summary>
        /// <param name="mpt">设备坐标</param>
        /// <param name="gpt">Grip的设备坐标位置</param>
        public virtual void MouseMove(Point mpt, Point gpt) { }
        /// <summary>
        /// Device-unit hit test: both offsets must be strictly under 8, so with integer points the
        /// sensitive area is 15 units across in each direction around gpt.
        /// </summary>
        public virtual bool Pick(Point mpt, Point gpt)
        {
            return Math.Abs(mpt.X - gpt.X) < 8 && Math.Abs(mpt.Y - gpt.Y) < 8;
        }
    }



    /// <summary>
    /// Width and height are in device units: InternalDraw scales by z before drawing, and Pick
    /// compares against mWidth and mHeight directly.
    /// </summary>
    public class GripPanel
    {
        internal Grand.Point3d mPoint;
        /// <summary>不包含移动偏移量</summary>
        int mWidth, mHeight;


        /// <summary>
        /// Entity the panel works on; LostFocus and StartEdit need it set.
        /// </summary>
        internal Entity mEntity;

        internal bool isMouseIn;

        /// <summary>
        /// The low two bits choose the horizontal shift and the next two bits the vertical shift;
        /// see GetMove.
        /// </summary>
        public int Alignment;

        object mData;

        internal SnowDraw doc;

        /// <summary>
        /// Taken by StartEdit and handed to the document by EndEdit.
        /// </summary>
        RevokeModify Mod;

        public GripPanel(Grand.Point2d pt, int w, int h, object dat)
        {
            mPoint = pt.To3d();
            mWidth = w;
            mHeight = h;
            mData = dat;
        }

        protected int Width { get { return mWidth; } set { mWidth = value; } }
        protected int Height { get { return mHeight; } set { mHeight = value; } }
        protected Entity Entity { get { return mEntity; } }
        protected object Data { get { return mData; } }

        /// <summary>
        /// Order matters: translating to mPoint, scaling by z, then translating by the alignment
        /// offset makes that offset, and everything Draw emits, count in device units around the
        /// anchor. Y is negated here and in the default Draw because Pick measures Y in the
        /// opposite direction.
        /// </summary>
        internal void InternalDraw(Geometry g, double z)
        {
            //设备位置
            Point dpt = GetMove();
            g.PushMatrix();
            g.Translated(mPoint);
            g.Scaled(z, z, 1);
            //设备位置
            g.Translated(new Point3d(dpt.X, -dpt.Y, 0));
            Draw(g);
            g.PopMatrix();
        }
        /// <summary>
        /// Default look: a red rectangle from the origin, extending mHeight in negative Y.
        /// </summary>
        protected virtual void Draw(Geometry g)
        {
            g.SetColor(Color.Red);
            g.FillRectangle(new Point2d(), mWidth, -mHeight);
        }

        /// <summary>
        /// Each internal mouse entry forwards to a protected virtual hook; the default hooks all
        /// return false.
        /// </summary>
        internal bool MouseDown(int x, int y)
        {
            return OnMouseDown(x, y);
        }
        protected virtual bool OnMouseDown(int x, int y)
        {
            return false;
        }
        internal bool MouseUp(int x, int y)
        {
            return OnMouseUp(x, y);
        }
        protected virtual bool OnMouseUp(int x, int y)
        {
            return false;
        }
        internal bool MouseMove(int x, int y)
        {
            return OnMouseMove(x, y);
        }
        protected virtual bool OnMouseMove(int x, int y)
        {
            return false;
        }
        internal bool MouseEnter()
        {
            return OnMouseEnter();
        }
        protected virtual bool OnMouseEnter()
        {
            return false;
        }
        internal bool MouseLeave()
        {
            return OnMouseLeave();
        }
        protected virtual bool OnMouseLeave()
        {
            return false;
        }

        /// <summary>
        /// Bits 0–1 give the X shift and bits 2–3 the Y shift: 0 or 3 means none, 1 half the size
        /// using integer division, 2 the full size. With Alignment 6 (binary 0110), width 40 and
        /// height 21, the X bits are 2, giving -40, and the Y bits are 1, giving -10.
        /// </summary>
        internal Point GetMove()
        {
            int vh = (Alignment & 3), ph = (Alignment >> 2) & 3;
            int px = 0, py = 0;
            if (vh == 1) px = -mWidth / 2;
            else if (vh == 2) px = -mWidth;
            if (ph == 1) py = -mHeight / 2;
            else if (ph == 2) py = -mHeight;
            return new Point(px, py);
        }

        /// <summary>
        /// x and y are device offsets from the anchor. The shifted rectangle is widened on every
        /// side by doc.mMouseSize2, and the bounds are inclusive, so doc must be set before this is
        /// called.
        /// </summary>
        internal bool Pick(int x, int y)
        {
            Point dpt = GetMove();
            int mMouseSize = doc.mMouseSize2;
            return x >= dpt.X - mMouseSize && x <= dpt.X + mWidth + mMouseSize &&
                y >= dpt.Y - mMouseSize && y <= dpt.Y + mHeight + mMouseSize;
        }

        /// <summary>清除焦点</summary>
        protected void LostFocus()
        {
            // The flag is cleared and the entity removed from the document's selection before
            // UpdateGrips, so the grips are rebuilt from the reduced selection.
            mEntity.isSelected = false;
            doc.SeleEntityS.Remove(mEntity);
            doc.UpdateGrips();
        }

        protected void Invalidate()
        {
            doc.UpdateGrips();
        }

        protected void StartEdit()
        {
            // The snapshot must be taken before the entity changes for EndEdit to have anything to
            // record.
            Mod = new RevokeModify(mEntity);
        }
        protected void EndEdit()
        {
            // Without an earlier StartEdit nothing is recorded; otherwise the snapshot is added
            // inside a StartRecord/EndRecord pair.
            if (Mod == null) return;
            doc.StartRecord();
            doc.AddRecord(Mod);
            doc.EndRecord();
        }
    }
}
