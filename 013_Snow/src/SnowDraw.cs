/*
 * Hosts a 2D drawing document as a WinForms control: it owns the entity list, the selection with
 * its grips, the view transform held in mContext, and an undo/redo history. Mouse and keyboard
 * events go to the current ToolBase. Named commands run as CommandVoid delegates on a background
 * thread through an Editor. Point snapping runs on its own short-lived thread, and its result is
 * marshalled back with Invoke. Drawing, picking, snapping, bounds and export all reuse each
 * entity's Draw method, fed with different Geometry subclasses that render, hit-test, measure or
 * collect.
 */
using System;
using System.Windows.Forms;
using System.Threading;
using System.Drawing;
using System.Collections.Generic;
using Grand;
using System.ComponentModel;
using System.Collections;

namespace Snow
{
    /// <summary>
    ///文档类
    /// </summary>
    public class SnowDraw : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// 易拾取标识
        /// </summary>
        [Obsolete]
        public static int SELEBOX = 6;
        /// <summary>
        /// 十字长度,在10-200范围
        /// </summary>
        [Obsolete]
        public static int CROSSBOX = 10;
        /// <summary>
        /// 光标颜色
        /// </summary>
        [Obsolete]
        public static System.Drawing.Color CURSORCOLOR = Color.FromArgb(255, 255, 255);
        /// <summary>
        /// 简单操作模式,易卡顿
        /// </summary>
        public bool SimpleTool = false;
        /// <summary>
        /// 记录本文档得图元
        /// </summary>
        internal List<Entity> EntityS;
        /// <summary>
        /// 选择得鼠标
        /// </summary>
        public List<Entity> SeleEntityS;
        
        /// <summary>
        /// Array copy of the selection, taken just before ClearSeleEntityS empties it and refreshed
        /// by Remove(Entity); null whenever the selection held nothing.
        /// </summary>
        internal Entity[] SeleEntitySFast;
        /// <summary>
        /// 抓点列表
        /// </summary>
        internal List<Grip> Grips;
        /// <summary>
        /// 克隆面板
        /// </summary>
        internal List<GripPanel> GripPanels;
        /// <summary>
        /// 上下文,矩阵和缩放值
        /// </summary>
        internal Context mContext;
        /// <summary>
        /// 找到得点
        /// </summary>
        internal CatchPoint findPoint = null;
        /// <summary>
        /// 用户选择的抓点
        /// </summary>
        internal Grip SeleGrip;
        /// <summary>
        /// 拖动图元
        /// </summary>
        internal DragEntity Drag;

        /// <summary>
        /// 找点线程
        /// </summary>
        private Thread FindPoint_Thread;
        /// <summary>
        /// 操作线程
        /// </summary>
        private Thread Command_Thread;
        /// <summary>
        /// 本地信息
        /// </summary>
        internal EditTextBox textBox;
        /// <summary>
        /// 鼠标动态提示
        /// </summary>
        internal float[, ,] BitmapData;
        /// <summary>
        /// 本地提示
        /// </summary>
        internal float[, ,] BitmapData2;
        /// <summary>
        /// 坐标提示
        /// </summary>
        internal float[, ,] BitmapData3;
        /// <summary>
        /// 正交绘图
        /// </summary>
        public bool Orthogonal = false;

        /// <summary>
        /// 正常图元移除事件
        /// </summary>
        public event RemoveEvent RemoveEntity;
        /// <summary>
        /// 选择图元发生改变
        /// </summary>
        public event SeleEntityChangedEvent SeleEntityChanged;

        /// <summary>
        /// 锁定不清空选择表
        /// </summary>
        internal bool LockClearSeleEntityS = false;
        /// <summary>
        /// Delegate passed to the most recent Command call.
        /// </summary>
        internal CommandVoid PreviousCommandVoid=null;
        /// <summary>
        /// Input-method context handle obtained in SnowDraw_Load and re-associated by WndProc.
        /// </summary>
        internal IntPtr m_hImc;

        /// <summary>
        /// World base point for orthogonal drawing. FindPoint aligns the cursor point with it, and
        /// _FindPoint hands it to GeometryCatch. Null means no base point, and starting or ending a
        /// command resets it.
        /// </summary>
        internal System.Nullable<Point3d> StartFindPoint = null;
        /// <summary>
        /// Text typed while isAcceptInput is set. SetMouseString edits it, and Enter, space or a
        /// right click hand it to tool.InputString.
        /// </summary>
        internal string CoomString = "";      // 
        int mMouseType = 3;                   // 系统默认光标
        int mMouseSize1 = 100;                // 系统十字光标长度
        /// <summary>
        /// Half the side, in pixels, of the square around the cursor that _FindPoint searches for
        /// snap points: with 5 the box runs from X-5 to X+5 and Y-5 to Y+5.
        /// </summary>
        internal int mMouseSize2 = 5;                // 易拾取误差

        /// <summary>
        /// Mask ANDed with the argument of SetState, so a cleared bit keeps that group of state
        /// from being reset; all bits set lets every reset through.
        /// </summary>
        internal UInt32 LockState = 0xffffffff;   // 改变状态时锁定的状态
        Context.MousePoint? mFistPoit = null;     // 记录鼠标第一次左键点击的坐标

        /// <summary>
        /// Command names, stored lower-cased and trimmed, mapped to the delegates that
        /// Command(string) runs.
        /// </summary>
        Dictionary<string, CommandVoid> CommandSet = new Dictionary<string, CommandVoid>();

        /// <summary>
        /// 构造函数
        /// </summary>
        public SnowDraw()
        {
            // mContext is built right after InitializeComponent and outside the try, because the
            // Operate setter below may call Draw, which uses it.
            InitializeComponent();
            mContext = new Context(Handle);
            // If any setup step throws, the control is disposed before the exception propagates.
            try
            {
                _ShowMode = false;
                DrawID = 0;                              // 该值决定了图形在固定移动时是否需要重新绘制
                Cursor = Context.BlankCursor;            // 默认光标切换为白色十字
                // Turning this off lets the command and snap threads touch the control's
                // properties without the WinForms cross-thread check throwing.
                Control.CheckForIllegalCrossThreadCalls = false;
                DefaultLayer = "";                       // 图层
                DimTypeS = new Dictionary<string, DimType>();    //标注类型
                ShowEntityS = new List<Entity>();
                EntityS = new List<Entity>();
                SeleEntityS = new List<Entity>();
                Grips = new List<Grip>();
                GripPanels = new List<GripPanel>();
                RegisterTypeS = new List<Type>();
                EndDraw = null;
                StartDraw = null;
                // The lists above must exist before Operate is assigned, because its setter calls
                // SetState, which clears Grips and GripPanels, and then Draw, which walks EntityS.
                Operate = new ToolBase();

                // defaultTool is taken from the tool the Operate setter just installed, so it is
                // ToolBase. setTool and _SetTool create this type when they are given a null tool
                // or one whose Initialization fails.
                defaultTool = tool.GetType();
                L_RevokeS = new List<RevokeList>();
                R_RevokeS = new List<RevokeList>();
                CurrentRevoke = null;
                isAcceptInput = false;

                Command_Thread = null;
                AllowFindPoint = true;
            }
            catch { base.Dispose(true); throw; }
        }

        internal void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            
            this.Name = "SnowDraw";
            this.Load += new EventHandler(SnowDraw_Load);
            this.ResumeLayout(false);

        }

        private void SnowDraw_Load(object sender, EventArgs e)
        {
            // The IME handle is taken here rather than in the constructor, and the built-in
            // commands are registered on load, so Command(string) finds none of them before the
            // control has loaded.
            m_hImc = Windows.ImmGetContext(this.Handle);             // 输入环境句柄
            CoomString = "";
            BitmapData = null;
            BitmapData2 = null;
            BitmapData3 = null;
            Orthogonal = false;
            // AddCommand lower-cases names, so "Line" is later found by Command("line") or
            // Command(" LINE ").
            AddCommand("Line", AcLine2D._DrawLine);
            AddCommand("PLine", AcPolyline2D._DrawPolyline2D);
            AddCommand("Rectang", AcPolyline2D._DrawPolyline2D2);
            AddCommand("Circle", AcCircle2D._DrawCircle);
            AddCommand("Arc", AcArc2D._DrawArc);
            AddCommand("Dimaligned", AcDimAligned._DrawDimAligned);
            AddCommand("Dimlinear", AcDimLinear._DrawDimLinear);
            AddCommand("Measure", AcDimLinear._DrawMeasure);
            AddCommand("Erase", ToolColle.Delete);
            AddCommand("Copy", ToolColle.CopyEntity);
            AddCommand("Move", ToolColle.MoveEntity);
            AddCommand("Mirror", ToolColle.MirrorEntity);
            AddCommand("Scale", ToolColle.ScaleEntity);
            AddCommand("Rotate", ToolColle.RotateEntity);
            AddCommand("Explode", ToolColle.ExplodeEntity);
            AddCommand("DText", ToolColle.DText);
            AddCommand("Trim", TrimEntity.Trim);
            AddCommand("Extend", ExtendEntity.Extend);
        }

        /// <summary>
        /// 添加图元
        /// </summary>
        /// <param name="es"></param>
        public void LoadEntityS(List<Entity> es)
        {
            // Replaces the whole drawing. Snapping stops, the old tool loses focus, and the
            // selection is unflagged and emptied. Undo and redo history are dropped because they
            // refer to the old entities.
            EndFindPoint();
            findPoint = null;
            if (tool != null) tool.LoseFocus();
            foreach (Entity e in SeleEntityS) e.isSelected = false;
            SeleEntityS.Clear();
            // Every reset bit is requested, but LockState still filters which ones apply.
            SetState(0xffffffff);
            // A fresh ToolBase is installed directly, not through Operate, so no redraw happens
            // here.
            tool = new ToolBase();
            tool.doc = this;
            tool.Initialization();
            L_RevokeS.Clear();
            R_RevokeS.Clear();
            CurrentRevoke = null;
            // The list is adopted by reference, not copied, and each entity's doc is pointed at
            // this control.
            EntityS = es;
            foreach (Entity e in es) e.doc = this;
        }

        /// <summary>
        /// 发送给找点线程
        /// </summary>
        internal void FindPointStart()
        {
            // Any snap search still running is aborted and the snap point cleared before a new one
            // starts, so at most one search thread exists. With AllowFindPoint false the method
            // stops after that cleanup.
            EndFindPoint();
            if (!AllowFindPoint) return;
            FindPoint_Thread = new Thread(new ParameterizedThreadStart(_FindPoint));
            // The thread receives the control and the boxed MousePt in one object array, since
            // ParameterizedThreadStart takes a single object.
            FindPoint_Thread.Start(new object[] {this, MousePt });
        }

        /// <summary>
        /// 取消找点线程
        /// </summary>
        internal void EndFindPoint()
        {
            if (FindPoint_Thread != null)
            {
                // Abort stops the search wherever it has got to. SetFindPoint(null) then clears
                // findPoint and, if a snap name had been shown, replaces the hint bitmap and
                // redraws.
                FindPoint_Thread.Abort();
                FindPoint_Thread = null;
            }
            SetFindPoint(this, null);
        }

        private static void _FindPoint(Object obj)
        {
            // Runs on the search thread. A GeometryCatch is built from the cursor box, the
            // cursor's world point and StartFindPoint. StartDraw gets the first chance to supply a
            // snap, and then visible entities are fed in until one yields a catch point.
            object[] obs = (object[])obj;
            SnowDraw doc = (SnowDraw)obs[0];
            Point pt = (Point)(obs[1]);
            GeometryCatch gp = new GeometryCatch(doc.mContext, doc.DimTypeS, doc.ClientRectangle.Width, doc.ClientRectangle.Height, new Bounds(new Point(pt.X - doc.mMouseSize2, pt.Y - doc.mMouseSize2), new Point(pt.X + doc.mMouseSize2, pt.Y + doc.mMouseSize2)), doc.GetPoint(pt), doc.StartFindPoint);
            gp._ViewRegion = doc.GetBound();
            if (doc.StartDraw != null) doc.StartDraw(gp);
            if (gp.catchPoint == null)
            {
                Bound3d region = doc.GetBound();
                foreach (Entity e in doc.EntityS)
                {
                    // Hidden, unknown, boundless, zero-bound and off-screen entities are skipped.
                    // The loop stops at the first entity that produces a catch point, so list
                    // order decides between candidates.
                    if (e.Hidden||e is UnknownEntity||e.Bound.IsEmpty||e.Bound.IsZero||!e.Bound.Intersect(region)) continue;
                    e.Draw(gp);
                    if (gp.catchPoint != null) break;
                }
            }
            CatchPoint cp = gp.getCatchPoint();
            // Only a found point is posted to the UI thread. When none is found, findPoint stays
            // null, since FindPointStart already cleared it through EndFindPoint.
            if (cp != null)
                doc.Invoke(new Action<SnowDraw, CatchPoint>(SetFindPoint), doc, cp);

        }
        /// <summary>
        /// 操作工具集
        /// </summary>
        internal ToolBase Operate
        {
            get
            {
                return tool;
            }
            set
            {
                // Switching tools stops snapping, clears the snap point, lets the old tool release
                // its state through LoseFocus and resets document state through SetState. Null
                // installs a plain ToolBase rather than defaultTool. The new tool gets doc before
                // Initialization, whose result is ignored here.
                EndFindPoint();
                findPoint = null;
                if (tool != null)
                    tool.LoseFocus();
                SetState();
                if (value == null) value = new ToolBase();
                value.doc = this;
                value.Initialization();
                tool = value;
                Draw();
            }
        }

        /// <summary>
        /// 选择图元发生改变
        /// </summary>
        internal void Initiation_SeleEntityChanged()
        {
            // Listeners receive the live SeleEntityS list, not a copy.
            if (SeleEntityChanged != null) SeleEntityChanged(SeleEntityS);
        }

        /// <summary>
        /// 清空选择集
        /// </summary>
        internal void ClearSeleEntityS()
        {
            // LockClearSeleEntityS is a one-shot guard: when set, this call only clears the flag
            // and keeps the selection, so the next call clears normally.
            if (LockClearSeleEntityS)
            {
                LockClearSeleEntityS = false; 
                return;
            }
            // Listeners are told with null before the list changes, and SeleEntitySFast then keeps
            // the old selection as an array.
            if (SeleEntityChanged != null) SeleEntityChanged(null);
            SeleEntitySFast = SeleEntityS.Count > 0 ? SeleEntityS.ToArray() : null;
            // Flags are cleared on the entities before the list is emptied, since drawing and
            // picking read isSelected.
            foreach (Entity e in SeleEntityS) e.isSelected = false;
            SeleEntityS.Clear();
            SeleGrip = null;
            Grips.Clear();
            GripPanels.Clear();
        }

        /// <summary>
        /// 重置文档状态
        /// </summary>
        /// <param name="v">列表意义</param>
        internal void SetState(UInt32 v = 0xffffffff)
        {
            // The requested bits are masked by LockState, and the indices of the result gate the
            // resets: 0 or 1 for grips, 2 for the text box, 3 to 5 for the three hint bitmaps (5
            // also clears the typed text) and 6 for the drag. For example, SetState(0xffffffff)
            // with LockState 0xffffffff resets all of them.
            Bool16 it = (Bool16)(v & LockState);
            if (it[0] || it[1])
            {
                SeleGrip = null;
                Grips.Clear();
                GripPanels.Clear();
            }
            if (it[2] && textBox != null)
            {
                // The open text box is ended with End(false), and its return value is not
                // recorded, unlike the End(true) call in OnMouseDown.
                textBox.End(false);
                ClearSeleEntityS();    //清空选择内容
                textBox = null;
            }
            if (it[3]) BitmapData = null;
            if (it[4]) BitmapData2 = null;
            if (it[5]) { BitmapData3 = null; CoomString = ""; }
            if (it[6] && Drag != null)
            {
                // Entities with Hidden set are the ones skipped by drawing and picking. Clearing
                // the flag here makes the dragged entity show again.
                Drag.entity.Hidden = false;
                Drag = null;
            }
        }

        /// <summary>
        /// 根据鼠标位置去选择,只选择销毁
        /// </summary>
        internal List<Entity> Select(bool isl, bool isOne, Bounds box, Func<Entity, bool> filter, bool findAll)
        {
            // Hit-tests entities against a screen box by drawing them into a GeometryPick, and isl
            // is handed to that pick geometry. The loop runs from the end of EntityS, so the most
            // recently added entity wins when isOne stops at the first match.
            Bound3d region = GetBound();
            List<Entity> L = new List<Entity>();
            if (EntityS == null || EntityS.Count == 0) return L;
            GeometryPick c = new GeometryPick(mContext, DimTypeS, ClientRectangle.Width, ClientRectangle.Height, isl, box);
            for (int i = EntityS.Count - 1; i >= 0; i--)
            {
                Entity e = EntityS[i];
                if (e.Hidden || e is UnknownEntity || e.Bound.IsEmpty || e.Bound.IsZero) continue;
                // findAll bypasses the view-region test, so entities outside the visible area are
                // also tested.
                if (findAll || e.Bound.Intersect(region))
                {
                    e.Draw(c);
                    if (c.isOK())
                    {
                        if (filter == null || filter(e))
                        {
                            L.Add(e);
                            if (isOne) break;    //只选中一个图元
                        }
                    }
                }
            }
            return L;
        }

        /// <summary>
        /// 添加一批选择集
        /// </summary>
        /// <param name="es"></param>
        [Obsolete]
        public void AddSelection(IList<Entity> es)
        {
            foreach (Entity ent in es)
            {
                // Entities already in the selection are skipped, which keeps SeleEntityS free of
                // duplicates.
                if (!SeleEntityS.Contains(ent))
                {
                    ent.isSelected = true;
                    SeleEntityS.Add(ent);
                }
            }
        }
        internal static void _AddSelection(SnowDraw dc, IList<Entity> es)
        {
            // Replaces the selection. The guard is reset first so the clear really happens. If
            // anything was added, the guard is set so the next ClearSeleEntityS call keeps this
            // selection. Listeners are notified in both cases.
            dc.LockClearSeleEntityS = false;
            dc.ClearSeleEntityS();
            if (es != null && es.Count > 0)
            {
                dc.AddSelection(es);
                dc.LockClearSeleEntityS = true;
            }
            dc.Initiation_SeleEntityChanged();
        }

        private void DrawMouse(bool hide = false)
        {
        }

        internal void SetCursor(int type)
        {
            // Types 1 to 3 use the Utility cursors, 4 the default cursor and 5 the two-axis move
            // cursor; any other number gives the blank cursor from Context.
            if (type == 1) Cursor = Utility.Cursor_1;
            else if (type == 2) Cursor = Utility.Cursor_2;
            else if (type == 3) Cursor = Utility.Cursor_3;
            else if (type == 4) Cursor = Cursors.Default;
            else if (type == 5) Cursor = Cursors.NoMove2D;
            else Cursor = Context.BlankCursor;
        }

        private static void _Parameterized(Object obj)
        {
            // Body of the command thread. It runs the command with its Editor, then the optional
            // follow-up from a third array slot, then closes any open undo record, clears the
            // selection through the Editor and drops the orthogonal base point.
            CommandVoid commandVoid=null;
            object[] obs = (object[])obj;
            CommandVoid _cmd = (CommandVoid)obs[0];
            Editor edt = (Editor)obs[1];
            if (obs.Length > 2) commandVoid = (CommandVoid)obs[2];
            _cmd(edt);
            if (commandVoid != null) commandVoid(edt);//执行下个后续操作
            // A command that is cancelled or ends early may leave its undo record open; it is closed here.
            edt.EndRecord();
            edt.ClearSeleEntityS();//清空选择集
            SnowDraw Doc = edt.Doc;
            Doc.StartFindPoint = null;
        }

        public void AddCommand(string name, CommandVoid t)
        {
            // Names are normalized to lower case without surrounding spaces. An empty name or a
            // null delegate is ignored, and registering an existing name replaces its delegate.
            name = name.ToLower().Trim();
            if (string.IsNullOrEmpty(name)||t==null)return;
            if (CommandSet.ContainsKey(name))
                CommandSet[name] = t;
            else
                CommandSet.Add(name, t);
        }
        /// <summary>
        /// 开后台线程运行
        /// </summary>
        /// <param name="name"></param>
        public void Command(string name)
        {
            // Lookup uses the same normalization as AddCommand, so case and surrounding spaces do
            // not matter, and an unknown name does nothing.
            name = name.ToLower().Trim();
            if (!CommandSet.ContainsKey(name)) return;
            CommandVoid _cmd = CommandSet[name];
            Command(_cmd);
        }
        public void Command(CommandVoid cmd)
        {
            // Starting a command clears the selection and base point, takes focus and resets to a
            // plain tool via Operate. It then aborts any command thread still running before
            // starting the new one with a fresh Editor, so only one command thread is kept.
            ClearSeleEntityS();//清空选择集
            StartFindPoint = null;
            Focus();
            Operate = null;
            PreviousCommandVoid = cmd;
            if (Command_Thread != null)
            {
                Command_Thread.Abort();
                Command_Thread = null;
            }
            Command_Thread = new Thread(_Parameterized);
            Command_Thread.Start(new object[] { cmd, new Editor(this) });
        }
        /// <summary>
        /// 执行命令并在结束后执行后续命令
        /// </summary>
        /// <param name="cmd"></param>
        public void Command(CommandVoid cmd,CommandVoid endcom)
        {
            // Same start-up as Command(CommandVoid); endcom travels in the third slot of the
            // thread argument, and _Parameterized runs it after cmd returns.
            ClearSeleEntityS();//清空选择集
            StartFindPoint = null;
            Focus();
            Operate = null;
            PreviousCommandVoid = cmd;
            if (Command_Thread != null)
            {
                Command_Thread.Abort();
                Command_Thread = null;
            }
            Command_Thread = new Thread(_Parameterized);
            Command_Thread.Start(new object[] { cmd, new Editor(this),endcom });
        }

        /// <summary>
        /// 根据样式名称得到标注样式
        /// </summary>
        [Obsolete]
        public DimType GetDimType(string name)
        {
            // Unknown or empty names yield a new DimType instead of null.
            if (!string.IsNullOrEmpty(name) && DimTypeS.ContainsKey(name))
                return DimTypeS[name];
            return new DimType();
        }

        /// <summary>
        /// 返回当前正在使用的所有图层
        /// </summary>
        [Obsolete]
        public void GetListAll(List<string> wuliliang)
        {
            // Layer "0" is added at the start of each call. Entities with an empty layer name add
            // nothing, and every other layer is added once.
            wuliliang.Add("0");
            foreach (Entity e in EntityS)
                if (e.Layer != "" && !wuliliang.Contains(e.Layer))
                    wuliliang.Add(e.Layer);
        }

        /// <summary>
        /// 是否开启低清模式
        /// </summary>
        [Obsolete]
        public void ShowMode(bool v)
        {
            _ShowMode = v;
        }

        /// <summary>
        /// 释放资源
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Background work is stopped before the GL context and components are released: the
            // snap search, the command thread and the visible-entity thread are aborted first.
            EndFindPoint();
            if (Command_Thread != null)
            {
                Command_Thread.Abort();
                Command_Thread = null;
            }
            if (SetShowEntityS_Thread != null)
            {//动态显示线程
                SetShowEntityS_Thread.Abort();
            }
            if (mContext != null)
            {
                mContext.Dispose();
                mContext = null;
            }
            if (components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);

        }

        /// <summary>
        /// 得到视图区域
        /// </summary>
        internal Bound3d GetBound()
        {
            // World rectangle of the visible client area. The bottom-left pixel (0, Height) and
            // the top-right pixel (Width, 0) are converted, and Z is widened to -1..+1 so flat
            // entities at Z 0 fall inside.
            Point3d LB = GetPoint(new Point(0, Height));
            Point3d RT = GetPoint(new Point(Width, 0));
            LB.Z = -1;            // 设置Z方向高度
            RT.Z = +1;
            return new Bound3d(LB, RT);
        }

        /// <summary>
        /// 刷新一些可见的图元
        /// </summary>
        [Obsolete]
        public void Commit()
        {
        }

        /// <summary>
        /// 销毁本地动态显示线程
        /// </summary>
        internal void SetShowEntityS_Thread_Stop()
        {
            // Stops the snap search, then aborts the thread running Commit2 if it is alive;
            // exceptions from the abort are swallowed.
            EndFindPoint();
            try
            {
                if (SetShowEntityS_Thread != null && SetShowEntityS_Thread.IsAlive)
                {
                    SetShowEntityS_Thread.Abort();
                    SetShowEntityS_Thread = null;
                }
            }
            catch { }
        }

        /// <summary>
        /// 刷新一些可见的图元
        /// </summary>
        internal void Commit2(object ob)
        {
            // Rebuilds ShowEntityS, the list the SeleEntity overloads pick from, by drawing every
            // entity into a GeometryPick covering the whole client area. The running thread is
            // stored so SetShowEntityS_Thread_Stop can abort it, and the field is reset on exit.
            SetShowEntityS_Thread = Thread.CurrentThread;//得到当前线程
            try
            {
                ShowEntityS.Clear();
                Bounds bx = new Bounds(new Point(0, 0), new Point(ClientRectangle.Width, ClientRectangle.Height));
                GeometryPick showE = new GeometryPick(mContext, DimTypeS, ClientRectangle.Width, ClientRectangle.Height, false, bx);
                int count = EntityS.Count;
                for (int i = 0; i < count; i++)
                {//循环不能遍历for和foreach,所以每次获得reference
                    // The count is read once, and the loop stops if EntityS grows or shrinks
                    // during the scan instead of going on with indices from the old length.
                    if (count != EntityS.Count) break;
                    Entity e = EntityS[i];
                    if (e.Hidden || e.GetType() == typeof(UnknownEntity)) continue;
                    e.Draw(showE);
                    if (showE.isOK()) ShowEntityS.Add(e);
                }
            }
            finally
            {
                SetShowEntityS_Thread = null;
            }
            SetShowEntityS_Thread = null;
        }

        /// <summary>
        /// 撤销添加
        /// </summary>
        internal void Revoke_AddEntity(Entity e, int i)
        {
            // Undo helper that puts an entity back at its earlier index; i must be within
            // 0..Count.
            e.setDoc(this);
            EntityS.Insert(i, e);
        }

        /// <summary>
        /// 撤销移除
        /// </summary>
        internal int Revoke_Remove(Entity e)
        {
            // Returns the entity's former index so the caller can record where it was. An entity
            // not in EntityS returns -1 with no changes.
            int n = EntityS.IndexOf(e);
            if (n < 0) return n;
            e.setDoc(null);
            EntityS.RemoveAt(n);
            Created(null);
            return n;
        }

        /// <summary>
        /// 得到光标
        /// </summary>
        internal System.Windows.Forms.Cursor GetCursor(int ty)
        {
            // Builds a cursor bitmap of side 2*len, centred at (len, len). With CROSSBOX 10 and
            // SELEBOX 6, len is 100. A ty other than 1 draws full-length cross lines through (100,
            // 100), and a ty other than 2 draws the square (94, 94), (106, 94), (106, 106), (94,
            // 106). A ty of -3 gives a blank 100 by 100 bitmap.
            int len = ty == -3 ? 50 : CROSSBOX * 10;
            Bitmap bitmap = new Bitmap(len * 2, len * 2);
            Graphics g = Graphics.FromImage(bitmap);
            g.Clear(System.Drawing.Color.FromArgb(0, 0, 0, 0));
            Pen p = new Pen(CURSORCOLOR);
            if (ty != 1 && ty != -3)
            {
                g.DrawLine(p, 0, len, bitmap.Width, len);
                g.DrawLine(p, len, 0, len, bitmap.Width);
            }
            if (ty != 2 && ty != -3)
            {
                Point[] ps = new Point[4];
                ps[1] = new Point(len + SELEBOX, len - SELEBOX);
                ps[0] = new Point(ps[1].Y, ps[1].Y);
                ps[2] = new Point(ps[1].X, ps[1].X);
                ps[3] = new Point(ps[1].Y, ps[1].X);
                g.DrawPolygon(p, ps);
            }
            // The cursor is created from the bitmap's icon handle before the pen, graphics and
            // bitmap are disposed.
            System.Windows.Forms.Cursor c = new System.Windows.Forms.Cursor(bitmap.GetHicon());
            p.Dispose();
            g.Dispose();
            bitmap.Dispose();
            return c;
        }

        /// <summary>
        /// 开始一个队列
        /// </summary>
        [Obsolete]
        public void StartRecord()
        {
            // Starts a new undo group. A non-empty open group is pushed onto the undo list first,
            // and the new group remembers the current view matrix and zoom. The list keeps at most
            // 20 groups, and a 21st push drops the oldest.
            if (CurrentRevoke != null && CurrentRevoke.Count > 0) L_RevokeS.Add(CurrentRevoke);
            CurrentRevoke = new RevokeList(mContext.modelMatrax, mContext.ZoomNum);
            if (L_RevokeS.Count > 20) L_RevokeS.RemoveAt(0);
        }

        /// <summary>
        /// 结束一个队列
        /// </summary>
        [Obsolete]
        public void EndRecord()
        {
            // Closes the open group. An empty group is discarded rather than stored, and the
            // 20-group cap applies.
            if (CurrentRevoke != null && CurrentRevoke.Count > 0) L_RevokeS.Add(CurrentRevoke);
            CurrentRevoke = null;
            if (L_RevokeS != null && L_RevokeS.Count > 20) L_RevokeS.RemoveAt(0);
        }

        /// <summary>
        /// 清除所有队列
        /// </summary>
        [Obsolete]
        public void ClearRecord()
        {
            CurrentRevoke = null;
            L_RevokeS.Clear();
            R_RevokeS.Clear();
        }

        /// <summary>
        /// 增加一个记录
        /// </summary>
        [Obsolete]
        public void AddRecord(Revoke r)
        {
            // Records are dropped when no group is open, so changes made outside StartRecord and
            // EndRecord leave no undo entry.
            if (CurrentRevoke != null) CurrentRevoke.Add(r);
        }

        /// <summary>
        /// 撤销命令 UNDO
        /// </summary>
        [Obsolete]
        public void PushRecord()
        {
            // Undo takes the open group if it has records, or else the newest closed group, and
            // replays it with Pop. The list Pop returns goes onto the redo list (capped at 20),
            // and its view matrix and zoom are restored. Reduction then resets the tool and
            // selection. The final repaint runs even when there was nothing to undo.
            RevokeList theList = null;
            if (CurrentRevoke != null && CurrentRevoke.Count > 0)
            {
                theList = CurrentRevoke;
                CurrentRevoke = null;
            }
            else if (L_RevokeS.Count > 0)
            {
                theList = L_RevokeS[L_RevokeS.Count - 1];
                L_RevokeS.RemoveAt(L_RevokeS.Count - 1);
            }
            if (theList != null && theList.Count > 0)
            {
                theList = theList.Pop(this);
                if (theList != null)
                {
                    mContext.modelMatrax = theList.modelMatrax;
                    mContext.ZoomNum = theList.ZoomNum;
                    R_RevokeS.Add(theList);
                    if (R_RevokeS.Count > 20) R_RevokeS.RemoveAt(0);
                    Reduction();
                }
            }
            Created(null);
            Commit();
            Draw();
        }

        /// <summary>
        /// REVOKE（按ESC撤销命令）
        /// </summary>
        [Obsolete]
        public void PopRecord()
        {
            // Redo mirrors PushRecord: it takes the open group or the newest redo group, replays
            // it with Pop and moves the result back onto the undo list.
            RevokeList theList = null;
            if (CurrentRevoke != null && CurrentRevoke.Count > 0)
            {
                theList = CurrentRevoke;
                CurrentRevoke = null;
            }
            else if (R_RevokeS.Count > 0)
            {
                theList = R_RevokeS[R_RevokeS.Count - 1];
                R_RevokeS.RemoveAt(R_RevokeS.Count - 1);
            }
            if (theList != null)
            {
                theList = theList.Pop(this);
                if (theList != null)
                {
                    mContext.modelMatrax = theList.modelMatrax;
                    mContext.ZoomNum = theList.ZoomNum;
                    L_RevokeS.Add(theList);
                    if (L_RevokeS.Count > 20) L_RevokeS.RemoveAt(0);
                    Reduction();
                }
            }
            Created(null);
            Commit();
            Draw();
        }

        /// <summary>
        /// 得到编辑器
        /// </summary>
        [Obsolete]
        public Editor GetEditor
        {
            get
            {
                // Each read creates a new Editor on this control.
                return new Editor(this);
            }
        }

        /// <summary>
        /// 打开自动捕捉
        /// </summary>
        [Obsolete]
        public void OpenFindPoint(bool v)
        {
            // Switching automatic snapping on or off also drops any current snap point and its
            // hint.
            openFindPoint = v;
            EndFindPoint();
            findPoint = null;
            BitmapData2 = null;
        }

        /// <summary>
        /// 获取捕捉点的坐标
        /// </summary>
        [Obsolete]
        public Point3d FindPoint()
        {
            // A snap point wins only while its screen position is within 10 pixels of the cursor
            // on both axes; otherwise the cursor's world point is used.
            if (findPoint != null)
            {
                Point3d p = findPoint.getPoint();
                Point pt = FormPoint(p);
                if (Math.Abs(pt.X - MousePt.X) < 10 && Math.Abs(pt.Y - MousePt.Y) < 10)
                    return findPoint.getPoint();
            }
            Point3d pf = GetPoint(MousePt);
            bool isO = Orthogonal;
            // Holding the key with code 16 (the value of Keys.ShiftKey) flips the Orthogonal
            // setting for this call.
            if (Windows.GetAsyncKeyState(16) != 0) isO = !isO;
            if (isO && StartFindPoint != null)
            {
                Point3d a = (Point3d)StartFindPoint;
                Vector3d sv = pf - a;
                // Orthogonal mode keeps the larger movement from StartFindPoint and cancels the
                // other. From a base of (0, 0), a cursor at (10, 3) becomes (10, 0), and one at
                // (2, 7) becomes (0, 7).
                if (Math.Abs(sv.Y) < Math.Abs(sv.X))
                    pf.Y = (a).Y;
                else
                    pf.X = a.X;
            }
            return pf;
        }

        /// <summary>
        /// 设置一个编辑工具
        /// </summary>
        /// <param name="t"></param>
        [Obsolete]
        public void setTool(ToolBase t)
        {
            // Installs a tool after clearing input, snapping, dynamic entities and hints. A tool
            // other than a plain ToolBase is remembered in ThePreviousTool. If t is null or its
            // Initialization returns false, a new defaultTool instance takes its place. The old
            // tool's LoseFocus runs only after the new one is in place.
            MouseEntity = null;
            SetAcceptInput(false);  // 关闭输入允许
            OpenFindPoint(false);   // 关闭自动捕捉
            StartFindPoint = null;  // 重置动态输入起点
            DynamicEntityS = null;  // 动态图元是一个临时的显示集,随着操作的转移该集合应该被销毁
            DynamicEntity = null;
            BitmapData2 = null;
            SetMouseString3("");
            SetCursor(3);
            ToolBase old = tool;
            if (tool != null && tool.GetType() != typeof(ToolBase))
                ThePreviousTool = tool;
            if (t != null)
            {
                t.doc = this;
                if (t.Initialization())
                {
                    tool = t;
                    if (old != null) old.LoseFocus();
                    return;
                }
            }
            ToolBase op = (ToolBase)Activator.CreateInstance(defaultTool);
            op.doc = this;
            op.Initialization();
            tool = op;
            if (old != null) old.LoseFocus();   // 调用操作的销毁
        }

        /// <summary>
        /// 设置一个编辑工具
        /// </summary>
        /// <param name="t"></param>
        [Obsolete]
        public void setTool2(ToolBase t)
        {
            // Same as setTool, except that ThePreviousTool is left unchanged.
            MouseEntity = null;
            SetAcceptInput(false);  // 关闭输入允许
            OpenFindPoint(false);   // 关闭自动捕捉
            StartFindPoint = null;  // 重置动态输入起点
            DynamicEntityS = null;  // 动态图元是一个临时的显示集,随着操作的转移该集合应该被销毁
            DynamicEntity = null;
            BitmapData2 = null;
            SetMouseString3("");
            SetCursor(3);
            ToolBase old = tool;
            if (t != null)
            {
                t.doc = this;
                if (t.Initialization())
                {
                    tool = t;
                    if (old != null) old.LoseFocus();
                    return;
                }

            }
            ToolBase op = (ToolBase)Activator.CreateInstance(defaultTool);
            op.doc = this;
            op.Initialization();
            tool = op;
            if (old != null) old.LoseFocus();   // 调用操作的销毁
        }


        /// <summary>
        /// 根据屏幕坐标计算世界坐标
        /// </summary>
        /// <param name="pt"></param>
        [Obsolete]
        public Point3d GetPoint(Point pt)
        {
            // Screen-to-world conversion delegated to mContext with the current client rectangle;
            // FormPoint below is the inverse.
            return mContext.GetPoint(this.ClientRectangle,pt);
        }

        /// <summary>
        /// 根据世界坐标计算屏幕坐标
        /// </summary>
        /// <param name="pt"></param>
        [Obsolete]
        public Point FormPoint(Point3d pt)
        {
            return mContext.FormPoint(this.ClientRectangle,pt);
        }

        /// <summary>
        /// 刷新图元和图形和鼠标光标
        /// </summary>
        [Obsolete]
        public void Draw()
        {
            // Repaints the whole view. Nothing is drawn in the designer, or when both client sides
            // are under 2 pixels.
            if (System.ComponentModel.LicenseManager.UsageMode == LicenseUsageMode.Designtime) return;
            if (ClientRectangle.Width < 2 && ClientRectangle.Height < 2) return;
            DrawMouse(true);
            mContext.Start2D(ClientRectangle);
            try
            {
                // Between Start2D and End2D the drawing order is: StartDraw hook, entities,
                // EndDraw hook, dynamic entity, the tool's jig, grips or the drag preview, the
                // dynamic entity list, snap marker, text box and one hint bitmap.
                Geometry g = new Geometry(this.mContext, DimTypeS);          // 创建图形类
                g.SetColor(255, 0, 0);                                       
                // The cursor point, after snapping and orthogonal rules, is handed to the
                // geometry.
                Point3d _MousePt = FindPoint();
                g._MousePoint = _MousePt;
                g._ViewRegion = GetBound();
                if (StartDraw != null) StartDraw(g);
                DrawEntitys(g);//显示所有图元
                if (EndDraw != null) EndDraw(g);
                if (DynamicEntity != null)                                   // 绘制动态图元
                {
                    g.SetColor(DynamicEntity.Color);
                    DynamicEntity.Draw(g);
                }
                if (tool != null && tool.Jig != null)                       // 抓取系统
                {
                    Point3d pms = FindPoint();
                    tool.Jig.WorldDraw(pms,g);
                }
                // While a drag is active, grips are not drawn; the drag object renders itself at
                // the cursor's world point instead.
                if (Drag == null)
                {
                    // entity2 of the selected grip is drawn in its own colour. When GetHideEntity
                    // is set, DrawEntitys skips the grip's original entity, so only this version
                    // shows.
                    if (SeleGrip != null && SeleGrip.entity2 != null)
                    {
                        g.SetColor(SeleGrip.entity2.Color);
                        SeleGrip.entity2.Draw(g);
                    }
                    // All grips except the selected one are drawn first. The selected grip is then
                    // drawn afterwards in red with isSetColor set.
                    for (int i = Grips.Count - 1; i >= 0; i--)
                    {
                        if (!Grips[i].Equals(SeleGrip))
                            Grips[i].Draw(g, mContext.ZoomNum);
                    }
                    if (SeleGrip != null)
                    {
                        if (!SeleGrip.GetHideEntity)
                        {
                            g.SetColor(255, 0, 0);
                            g.isSetColor = true;
                            SeleGrip.Draw(g, mContext.ZoomNum);
                            g.isSetColor = false;
                        }
                        SeleGrip.SelectDraw(g, mContext.ZoomNum);
                    }
                    for (int i = GripPanels.Count - 1; i >= 0; i--)
                        GripPanels[i].InternalDraw(g, mContext.ZoomNum);
                }
                else
                    Drag.Draw(g, GetPoint(MousePt));
                if (DynamicEntityS != null)
                    foreach (Entity ent in DynamicEntityS)
                    {
                        g.SetColor(ent.Color);
                        ent.Draw(g);
                    }
                if (findPoint != null)
                    findPoint.Draw(mContext.ZoomNum);
                if (textBox != null) textBox.Draw(g);
                // Only one hint bitmap shows, chosen in the order typed text, snap name,
                // coordinate text. It is drawn 20 pixels right of and 50 pixels below the cursor.
                if (BitmapData != null)
                {
                    Point pt = new Point(MousePt.X + 20, MousePt.Y + 50);
                    Point3d pf = GetPoint(pt);
                    GL.DrawBitmap(pf, BitmapData);
                }
                else if (BitmapData2 != null)
                {
                    Point pt = new Point(MousePt.X + 20, MousePt.Y + 50);
                    Point3d pf = GetPoint(pt);
                    GL.DrawBitmap(pf, BitmapData2);
                }
                else if (BitmapData3 != null)
                {
                    Point pt = new Point(MousePt.X + 20, MousePt.Y + 50);
                    Point3d pf = GetPoint(pt);
                    GL.DrawBitmap(pf, BitmapData3);
                }
            }

            catch { }
            // Any exception while drawing is swallowed by the empty catch, and End2D still runs
            // afterwards.
            mContext.End2D();
            DrawMouse(false);
        }

        /// <summary>
        /// 显示所有图元
        /// </summary>
        private void DrawEntitys(Geometry g)
        {
            // Bounds are cached on each entity. An empty bound is computed once by drawing into a
            // GeometryRegion, and an entity that still yields nothing gets Bound3d.Zero.
            bool b = SeleGrip != null && SeleGrip.GetHideEntity;  // 选择抓手时隐藏图元
            Bound3d region = g._ViewRegion;
            foreach (Entity e in EntityS)
            {
                if (e.Hidden) continue;
                if (e is UnknownEntity) continue;
                if (b && e.Equals(SeleGrip.entity)) continue;   // 抓手坐标等于当前图素
                if (e.Bound.IsEmpty)
                { 
                    GeometryRegion g2 = new GeometryRegion(DimTypeS, false);
                    e.Draw(g2);
                    e.Bound = g2.Bound;
                    if (e.Bound.IsEmpty)
                    {
                        e.Bound = Bound3d.Zero;
                        continue;
                    }
                }
                // && binds tighter than ||. So SimpleTool draws every remaining entity with no
                // view culling, zero-bound ones included; otherwise only non-zero bounds that
                // intersect the view are drawn.
                if (SimpleTool || !e.Bound.IsZero && e.Bound.Intersect(region))
                {
                    g.SetColor(e.Color);      // 请务必对每个图素设置自己的颜色
                    // Selected entities are drawn between SelectionMod and EndSelectionMod on the
                    // context.
                    if (e.isSelected) mContext.SelectionMod();
                    e.Draw(g);
                    if (e.isSelected) mContext.EndSelectionMod();
                }
            }
        }

        /// <summary>
        /// 通知图元被重绘
        /// </summary>
        [Obsolete]
        public void Created(Entity ent)
        {
            // Replaces the entity's cached bound with Bound3d.Infinity; a null entity does
            // nothing.
            if (ent != null)
                ent.Bound = Bound3d.Infinity;
        }

        /// <summary>
        /// 回到默认操作
        /// </summary>
        [Obsolete]
        public void Reduction()
        {
            // Returns to the default tool through _SetTool. It then clears selection, grips,
            // dynamic entities, snapping, the text box and all hints, and repaints.
            MouseEntity = null;
            SetCursor(3);
            _SetTool(this, null);
            DynamicEntity = null;
            foreach (Entity e in SeleEntityS)  // SeleEntityS集合中保存的图元不能有双份
                e.isSelected = false;
            SeleEntityS.Clear();
            Grips.Clear();
            GripPanels.Clear();
            DynamicEntity = null;
            DynamicEntityS = null;
            SeleGrip = null;
            EndFindPoint();
            if (textBox != null)
            {
                textBox.End(false);
                ClearSeleEntityS();    //清空选择内容
                textBox = null;
            }
            CoomString = "";
            BitmapData = null;
            BitmapData2 = null;
            BitmapData3 = null;
            Draw();
        }

        /// <summary>
        /// 释放所有内核
        /// </summary>
        [Obsolete]
        public void FreeKernel()
        { }

        /// <summary>
        /// 通过事务添加一个图元
        /// </summary>
        [Obsolete]
        public void AddEntity(Entity e)
        {
            // Appends to EntityS and records a RevokeAdd, which is kept only if StartRecord has
            // opened a group.
            e.setDoc(this);
            EntityS.Add(e);
            Created(e);
            AddRecord(new RevokeAdd(e));
        }

        /// <summary>
        /// 通过事务添加一批图元
        /// </summary>
        [Obsolete]
        public void AddEntityS(IList<Entity> es)
        {
            // Same steps as AddEntity for each entity in turn, with no repaint afterwards.
            foreach (Entity e in es)
            {
                e.setDoc(this);
                EntityS.Add(e);
                Created(e);
                AddRecord(new RevokeAdd(e));
            }
        }

        public void SetEntityS(List<Entity> es, Dictionary<string, DimType> dimTypeS)
        {
            // Swaps in a new entity list and dimension styles without touching selection, tool or
            // undo history. The visible list is emptied, and each entity's Created is called.
            ShowEntityS.Clear();
            EntityS = es;
            foreach(Entity e in es)
            {
                e.setDoc(this);
                e.Created();
            }
            DimTypeS = dimTypeS;
        }

        /// <summary>
        /// 移除an批图元
        /// </summary>
        internal void Remove(IList<Entity> es)
        {
            // Removes a batch with one undo record per entity. A RemoveEntity listener can veto an
            // entity by setting Cancel; the same args object is reused, so Cancel is reset before
            // each call.
            if (es == null || es.Count == 0) return;
            CancelEventArgs e = new CancelEventArgs();
            foreach (Entity ent in es)
            {
                if (RemoveEntity != null)
                {
                    e.Cancel = false;
                    RemoveEntity(ent, e);
                    if (e.Cancel) continue;
                }
                // The index is taken before removal so RevokeRemove knows where the entity was. It
                // is -1 for an entity not in EntityS, and that entity still gets a record.
                int n = EntityS.IndexOf(ent);  // 查找图元在表中的位置
                EntityS.Remove(ent);           // 必须引用Entity和哈稀值相同的图元才能删除相应的图元
                SeleEntityS.Remove(ent);       // 请查看RemoveAll的程序设计+
                ent.isSelected = false;
                // Grips and panels of the entity are removed in place, and i-- re-checks the
                // element that shifts into the freed slot.
                for (int i = 0; i < Grips.Count; i++)
                    if (Grips[i].entity.Equals(ent)) { Grips.RemoveAt(i); i--; }
                for (int i = 0; i < GripPanels.Count; i++)
                    if (GripPanels[i].mEntity.Equals(ent)) { GripPanels.RemoveAt(i); i--; }
                AddRecord(new RevokeRemove(ent, n));
            }
            Draw();
        }

        /// <summary>
        /// 移除一个图元
        /// </summary>
        internal void Remove(Entity e)
        {
            // A veto from RemoveEntity, or an entity not in EntityS, leaves everything unchanged.
            // Otherwise the entity leaves the document, selection, grips and panels, and a
            // RevokeRemove with its old index is recorded. The selection snapshot is then
            // refreshed and the view redrawn.
            if (RemoveEntity != null)
            {
                CancelEventArgs ce = new CancelEventArgs();
                RemoveEntity(e, ce);
                if (ce.Cancel) return;
            }
            int n = EntityS.IndexOf(e);
            if (n >= 0)
            {
                EntityS.RemoveAt(n);
                SeleEntityS.Remove(e);//请查看RemoveAll的程序设计
                e.isSelected = false;
                for (int i = 0; i < Grips.Count; i++)
                    if (Grips[i].entity.Equals(e)) { Grips.RemoveAt(i); i--; }
                for (int i = 0; i < GripPanels.Count; i++)
                    if (GripPanels[i].mEntity.Equals(e)) { GripPanels.RemoveAt(i); i--; }
                AddRecord(new RevokeRemove(e, n));
                SeleEntitySFast = SeleEntityS.Count > 0 ? SeleEntityS.ToArray() : null;
                Draw();
            }
        }

        /// <summary>
        /// 移除，但会受限于事务F==null时移除所有
        /// </summary>
        [Obsolete]
        public void RemoveAll(Func<Entity, bool> F)
        {
            // The visible-entity thread is stopped first, since Commit2 reads EntityS while this
            // method removes from it.
            SetShowEntityS_Thread_Stop();
            // A null filter empties the document and the shown list without undo records and
            // without touching the selection or grips.
            if (F == null)
            {
                EntityS.Clear();
                ShowEntityS.Clear();
                Created(null);
                Commit();
                return;
            }
            // Walking from the end keeps the remaining indices valid while items are removed, and
            // i is the entity's position when its RevokeRemove is recorded.
            for (int i = EntityS.Count - 1; i >= 0; i--)
            {
                if (F(EntityS[i]))
                {
                    SeleEntityS.Remove(EntityS[i]);//键选择集同时移除，由于HashSet移除限制，
                    //必须一致，因此该示例演示如何移除图元和选择集
                    EntityS[i].isSelected = false;
                    for (int j = Grips.Count - 1; j >= 0; j--)
                        if (Grips[j].entity.Equals(EntityS[i]))
                            Grips.RemoveAt(j);
                    for (int j = GripPanels.Count - 1; j >= 0; j--)
                        if (GripPanels[j].mEntity.Equals(EntityS[i]))
                            GripPanels.RemoveAt(j);
                    EntityS[i].setDoc(null);
                    if (CurrentRevoke != null)
                        AddRecord(new RevokeRemove(EntityS[i], i));
                    EntityS.RemoveAt(i);
                }
            }
            ShowEntityS.Clear();
            Created(null);
            Commit();
        }

        /// <summary>
        /// 从新给所有图元创建编号
        /// </summary>
        [Obsolete]
        public void RemoveID()
        {
            Created(null);
        }

        /// <summary>
        /// 将图元转换为泛型表
        /// </summary>
        [Obsolete]
        public List<Entity> ToList()
        {
            // Returns a shallow copy, so adding to or removing from the result leaves EntityS
            // unchanged.
            List<Entity> es = new List<Entity>();
            es.AddRange(EntityS);
            return es;
        }

        /// <summary>
        /// 选择之类的过滤器
        /// </summary>
        [Obsolete]
        public List<Entity> Where(Func<Entity, bool> F)
        {
            List<Entity> es = new List<Entity>();
            foreach (Entity e in EntityS)
                if (F(e))
                    es.Add(e);
            return es;
        }

        /// <summary>
        /// 所有类表的遍历
        /// </summary>
        [Obsolete]
        public void ForEach(Action<Entity> F)
        {
            foreach (Entity e in EntityS)
                F(e);
        }

        /// <summary>
        /// 将图元分解为图元集合
        /// </summary>
        [Obsolete]
        public List<Entity> ExplodeEntity(Entity e)
        {

            // Drawing into an ExplodeGeometry collects the entity's pieces as separate entities.
            ExplodeGeometry g = new ExplodeGeometry(DimTypeS);
            e.Draw(g);
            return g.EntityS;
        }

        /// <summary>
        /// 图元的个数
        /// </summary>
        [Obsolete]
        public int Count()
        {
            return EntityS.Count;
        }

        /// <summary>
        /// 注册类型,已注册则忽略
        /// </summary>
        [Obsolete]
        public void RegisterType(Type ty)
        {
            // count reaches RegisterTypeS.Count only when the loop finds no equal type, so a type
            // is added once.
            int count = 0;
            foreach (Type _ty in RegisterTypeS)
            {
                if (_ty == ty) break;
                count++;
            }
            if (count == RegisterTypeS.Count)
                RegisterTypeS.Add(ty);
        }

        /// <summary>
        /// 从选择集中移除一个图元
        /// </summary>
        [Obsolete]
        public void ClearSeleEntityS(Entity entity)
        {
            // Deselects one entity and drops its grips and panels. The selected grip is reset even
            // if it belonged to another entity.
            SeleGrip = null;
            entity.isSelected = false;
            SeleEntityS.Remove(entity);
            for (int i = 0; i < Grips.Count; i++)
                if (entity.Equals(Grips[i].entity))
                { Grips.RemoveAt(i); i--; }
            for (int i = 0; i < GripPanels.Count; i++)
                if (entity.Equals(GripPanels[i].mEntity))
                { GripPanels.RemoveAt(i); i--; }
        }

        /// <summary>
        /// 遍历显示图元,包括显示在界面上的
        /// </summary>
        [Obsolete]
        public List<Entity> SeleEntity(Func<Entity, bool> filter)
        {
            // Returns the unselected, visible entities of ShowEntityS that pass the filter,
            // scanning from the end; a null filter accepts all of them. Only entities gathered by
            // the last Commit2 run are considered.
            EndFindPoint();
            List<Entity> L = new List<Entity>();
            lock (ShowEntityS)
            {
                try
                {
                    for (int i = ShowEntityS.Count - 1; i >= 0; i--)
                    {
                        if (ShowEntityS[i].Hidden) continue;
                        if (ShowEntityS[i].isSelected) continue;
                        if (filter == null || filter(ShowEntityS[i]))
                            L.Add(ShowEntityS[i]);
                    }
                }
                catch { }
            }
            return L;
        }

        /// <summary>
        /// 按照矩形选择图元
        /// </summary>
        [Obsolete]
        public bool SeleEntity(Point3d spt, Point3d ept, bool isL, Func<Entity, bool> filter)
        {
            EndFindPoint();
            Point pt = FormPoint(spt);
            Point pt2 = FormPoint(ept);
            // The two world corners are turned into screen points and normalized into a top-left
            // and bottom-right box, whatever order they came in. For example, screen points (50,
            // 10) and (20, 40) give the box (20, 10)-(50, 40).
            int topy = pt.Y < pt2.Y ? pt.Y : pt2.Y;
            int leftx = pt.X < pt2.X ? pt.X : pt2.X;
            Point leftTop = new Point(leftx, topy);
            Point rightTop = leftTop;
            int bottome = pt.Y > pt2.Y ? pt.Y : pt2.Y;
            int rightx = pt.X > pt2.X ? pt.X : pt2.X;
            Point rightBottom = new Point(rightx, bottome);
            Point leftBottom = rightBottom;
            bool OK = false;
            GeometryPick ge = new GeometryPick(mContext, DimTypeS, ClientRectangle.Width, ClientRectangle.Height, isL, new Bounds(leftTop, rightBottom));
            lock (ShowEntityS)
            {
                try
                {
                    // Each unselected hit that passes the filter is added to the selection and
                    // flagged. The result is true when at least one was added, and false after any
                    // exception even if some were already added.
                    for (int i = ShowEntityS.Count - 1; i >= 0; i--)
                    {
                        if (ShowEntityS[i].Hidden) continue;
                        if (ShowEntityS[i].isSelected) continue;
                        ShowEntityS[i].Draw(ge);
                        if (!ge.isOK()) continue;
                        if (filter != null && !filter(ShowEntityS[i])) continue;
                        SeleEntityS.Add(ShowEntityS[i]);
                        ShowEntityS[i].isSelected = true;
                        OK = true;
                    }
                }
                catch { OK = false; }
            }
            return OK;
        }

        /// <summary>
        /// 坐标选择图元,选择一个返回1,反选一个返回0,选择不到任何图元返回-1
        /// </summary>
        [Obsolete]
        public int SeleEntity(Point pt, Func<Entity, bool> filter)
        {
            // Point pick with a box SELEBOX pixels around pt, scanning from the end of
            // ShowEntityS. A Shift-click on a selected hit deselects it, rebuilds any shown grips
            // and returns 0. An unselected hit that passes the filter is selected and returns 1.
            // Otherwise the result is -1.
            EndFindPoint();
            int ok = -1;
            GeometryPick ge;
            lock (ShowEntityS)
            {
                ge = new GeometryPick(mContext, DimTypeS, ClientRectangle.Width, ClientRectangle.Height, false, new Bounds(
                    new Point(pt.X - SELEBOX, pt.Y - SELEBOX),
                    new Point(pt.X + SELEBOX, pt.Y + SELEBOX)));
                for (int i = ShowEntityS.Count - 1; i >= 0; i--)
                {
                    if (ShowEntityS[i].Hidden) continue;
                    ShowEntityS[i].Draw(ge);
                    bool isOK = ge.isOK();
                    if (ShowEntityS[i].isSelected)
                    {
                        // A selected entity is skipped unless Shift is held and it was hit, so a
                        // plain click passes through selected entities to ones below.
                        if (Windows.GetAsyncKeyState((int)Keys.ShiftKey) == 0 || !isOK) continue;
                        ShowEntityS[i].isSelected = false;
                        SeleEntityS.Remove(ShowEntityS[i]);
                        if (Grips.Count > 0 || GripPanels.Count > 0) UpdateGrips();
                        return 0;
                    }
                    else
                        if (isOK && (filter == null || filter(ShowEntityS[i])))
                        {
                            ok = 1;
                            SeleEntityS.Add(ShowEntityS[i]);
                            ShowEntityS[i].isSelected = true;
                            return ok;
                        }
                }
            }
            return ok;
        }

        /// <summary>
        /// 坐标选择图元
        /// </summary>
        [Obsolete]
        public void SeleEntityFun(System.Drawing.Point pt, Func<Entity, bool> filter)
        {
            // Runs the same pick as SeleEntity(Point, ...) without changing the selection; the
            // loop only stops at the first hit that passes the filter.
            EndFindPoint();
            Point p_2 = new System.Drawing.Point(pt.X + SELEBOX, pt.Y + SELEBOX);
            Point p_1 = new System.Drawing.Point(pt.X - SELEBOX, pt.Y - SELEBOX);
            GeometryPick ge = new GeometryPick(mContext, DimTypeS, ClientRectangle.Width, ClientRectangle.Height, false, new Bounds(p_1, p_2));
            lock (ShowEntityS)
            {
                try
                {
                    for (int i = ShowEntityS.Count - 1; i >= 0; i--)
                    {
                        if (ShowEntityS[i].Hidden) continue;
                        ShowEntityS[i].Draw(ge);
                        if (ge.isOK() && (filter == null || filter(ShowEntityS[i]))) break;
                    }
                }
                catch { }
            }
        }

        /// <summary>
        /// 按照矩形选择图元，此时返回选择的图元表
        /// </summary>
        [Obsolete]
        public List<Entity> SeleEntity2(Point3d spt, Point3d ept, bool isL, Func<Entity, bool> filter)
        {
            // Unlike SeleEntity(Point3d, ...), this scans EntityS rather than ShowEntityS. It
            // applies the filter before drawing, skips selected and unknown entities, and returns
            // matches without selecting them.
            Point pt = FormPoint(spt);
            Point pt2 = FormPoint(ept);
            int topy = pt.Y < pt2.Y ? pt.Y : pt2.Y;
            int leftx = pt.X < pt2.X ? pt.X : pt2.X;
            Point leftTop = new Point(leftx, topy);
            Point rightTop = leftTop;
            int bottome = pt.Y > pt2.Y ? pt.Y : pt2.Y;
            int rightx = pt.X > pt2.X ? pt.X : pt2.X;
            Point rightBottom = new Point(rightx, bottome);
            Point leftBottom = rightBottom;
            List<Entity> _Entitys2 = new List<Entity>();
            GeometryPick ge = new GeometryPick(mContext, DimTypeS, ClientRectangle.Width, ClientRectangle.Height, isL, new Bounds(leftTop, rightBottom));
            for (int i = EntityS.Count - 1; i >= 0; i--)
            {
                if (EntityS[i].Hidden || EntityS[i].isSelected || EntityS[i].GetType() == typeof(UnknownEntity)) continue;
                if (filter != null && !filter(EntityS[i])) continue;
                EntityS[i].Draw(ge);
                if (ge.isOK()) _Entitys2.Add(EntityS[i]);
            }
            return _Entitys2;
        }

        /// <summary>
        /// 得到抓手
        /// </summary>
        [Obsolete]
        public void UpdateGrips()
        {
            // Rebuilds grips and grip panels from the selection, stamping each with its entity;
            // panels also get this document.
            Grips.Clear();                       // 清空抓手列表
            GripPanels.Clear();                  // 清空面板列表
            SeleGrip = null;
            foreach (Entity ent in SeleEntityS)  // 得到选择元素表
            {
                List<Grip> lst = new List<Grip>();  // 抓手列表
                List<GripPanel> lst2 = new List<GripPanel>(); //自己定义抓手列表
                ent.GetGripPoints(lst);          // 得到该元素抓手
                ent.GetGripPanels(lst2);         // 得到该元素抓手列表面板
                foreach (Grip l in lst)
                    l.entity = ent;
                foreach (GripPanel l in lst2)
                {
                    l.doc = this;
                    l.mEntity = ent;
                }
                Grips.AddRange(lst);                 // 
                GripPanels.AddRange(lst2);
                // With more than one entity selected, all grips and panels are dropped and the
                // loop ends once the total passes 50. For example, three entities with 20 grips
                // each reach 60 on the third. A single selected entity keeps any number of grips.
                if (SeleEntityS.Count > 1 && Grips.Count > 50)
                {
                    Grips.Clear();
                    GripPanels.Clear();
                    return;
                }
            }
        }

        /// <summary>
        /// 根据矩形显示区域
        /// </summary>
        /// <param name="sp">区域两个相对角点</param>
        /// <param name="ep">正交矩形的两个顶点坐标</param>
        public void Show(Point3d sp, Point3d ep)
        {
            // Fits the view to a world box. ZoomNum, in world units per pixel, is the larger of
            // the two axis ratios with a 100-unit margin, and the matrix moves the box centre to
            // the origin. For example, a box (0,0)-(1000,500) in an 800 by 600 client gives
            // 1100/800 = 1.375 and 600/600 = 1, so ZoomNum is 1.375 and the translation is (-500,
            // -250).
            double minx = sp.X < ep.X ? sp.X : ep.X;
            double maxx = sp.X > ep.X ? sp.X : ep.X;
            double miny = sp.Y < ep.Y ? sp.Y : ep.Y;
            double maxy = sp.Y > ep.Y ? sp.Y : ep.Y;
            double ZoomNum1 = (maxx - minx + 100) / ClientRectangle.Width;   //
            double ZoomNum2 = (maxy - miny + 100) / ClientRectangle.Height;
            double ZoomNum = ZoomNum1 > ZoomNum2 ? ZoomNum1 : ZoomNum2;
            mContext.ZoomNum = ZoomNum;
            Matrax3d ma = new Matrax3d(1, 0, 0, -minx - (maxx - minx) / 2,
                0, 1, 0, -miny - (maxy - miny) / 2, 0, 0, 1, 0, 0, 0, 0, 1);
            mContext.modelMatrax = ma;
            Draw();
        }

        /// <summary>
        /// 全部显示
        /// </summary>
        public void ShowAll()
        {
            // Extents come from drawing every known entity into one GeometryRegion. An empty
            // document leaves the view unchanged.
            if (EntityS.Count == 0) return;
            GeometryRegion g = new GeometryRegion(DimTypeS, true);
            foreach (Entity e in EntityS)
            {
                if (e.GetType() == typeof(UnknownEntity)) continue;
                e.Draw(g);
            }
            Point3d maxPt = g.Bound.RTPoint;
            Point3d minPt = g.Bound.LBPoint;
            Show(minPt, maxPt);
            Commit();
        }

        /// <summary>
        /// 得到图元的坐标
        /// </summary>
        [Obsolete]
        public void GetBoundingBox(Entity e, ref Point3d minPoint, ref Point3d maxPoint)
        {
            // Returns the bounds of one entity as its lower-left and upper-right corners.
            GeometryRegion g = new GeometryRegion(DimTypeS, false);
            e.Draw(g);
            minPoint = g.Bound.LBPoint;
            maxPoint = g.Bound.RTPoint;
        }

        /// <summary>
        /// 得到所有图元的区域坐标
        /// </summary>
        [Obsolete]
        public void GetBoundingBoxAll(ref Point3d minPoint, ref Point3d maxPoint)
        {
            // With no entities, the ref arguments keep their incoming values.
            if (EntityS.Count == 0) return;
            GeometryRegion g = new GeometryRegion(DimTypeS, true);
            foreach (Entity e in EntityS)
            {
                if (e.GetType() == typeof(UnknownEntity)) continue;
                e.Draw(g);
            }
            minPoint = g.Bound.LBPoint;
            maxPoint = g.Bound.RTPoint;
        }

        /// <summary>
        /// 根据过滤器选择特殊图元
        /// </summary>
        [Obsolete]
        public List<object> PickName(System.Drawing.Point pt, Action<Geometry> filter)
        {
            // Runs the filter against a GeometryName with a box SELEBOX pixels around pt, and
            // returns what it collected, or null when it collected nothing.
            Point pt2 = new Point(pt.X + SELEBOX, pt.Y + SELEBOX);
            Point pt1 = new Point(pt.X - SELEBOX, pt.Y - SELEBOX);
            GeometryName g = new GeometryName(mContext, DimTypeS, ClientRectangle.Width, ClientRectangle.Height, false, pt1, pt2);
            filter(g);
            return g.DataList.Count > 0 ? g.DataList : null;
        }

        /// <summary>
        /// 筛选器编写应当包括实体对象获得动态图元集合
        /// </summary>
        [Obsolete]
        public List<object> PickName(Entity e, Point pt)
        {
            Point pt2 = new Point(pt.X + SELEBOX, pt.Y + SELEBOX);
            Point pt1 = new Point(pt.X - SELEBOX, pt.Y - SELEBOX);
            GeometryName g = new GeometryName(mContext, DimTypeS, ClientRectangle.Width, ClientRectangle.Height, false, pt1, pt2);
            e.Draw(g);
            return g.DataList.Count > 0 ? g.DataList : null;
        }

        internal static List<Object> PickNameW(SnowDraw sd, Entity e,Point3d pf)
        {
            // World-point variant: pf is first converted to screen, so the box is still SELEBOX
            // pixels each way.
            Point pt = sd.FormPoint(pf);
            Point pt2 = new Point(pt.X + SELEBOX, pt.Y + SELEBOX);
            Point pt1 = new Point(pt.X - SELEBOX, pt.Y - SELEBOX);
            GeometryName g = new GeometryName(sd.mContext, sd.DimTypeS, sd.ClientRectangle.Width, sd.ClientRectangle.Height, false, pt1, pt2);
            e.Draw(g);
            return g.DataList.Count > 0 ? g.DataList : null;
        }
        internal static List<Object> PickNameWW(SnowDraw sd, Point3d pf, Action<Geometry> filter)
        {
            Point pt = sd.FormPoint(pf);
            Point pt2 = new Point(pt.X + SELEBOX, pt.Y + SELEBOX);
            Point pt1 = new Point(pt.X - SELEBOX, pt.Y - SELEBOX);
            GeometryName g = new GeometryName(sd.mContext, sd.DimTypeS, sd.ClientRectangle.Width, sd.ClientRectangle.Height, false, pt1, pt2);
            filter(g);
            return g.DataList.Count > 0 ? g.DataList : null;
        }

        /// <summary>
        /// 得到表范围区域
        /// </summary>
        [Obsolete]
        public static void GetListBoundingBox(List<Entity> es, ref Point3d minPoint, ref Point3d maxPoint)
        {
            // Static version that passes null dimension styles to the region geometry; an empty
            // list leaves the ref arguments unchanged.
            if (es.Count == 0) return;
            GeometryRegion g = new GeometryRegion(null, false);
            foreach (Entity e in es)
            {
                if (e.GetType() == typeof(UnknownEntity)) continue;
                e.Draw(g);
            }
            minPoint = g.Bound.LBPoint;
            maxPoint = g.Bound.RTPoint;
        }

        /// <summary>
        /// 得到线段上的交点
        /// </summary>
        [Obsolete]
        public List<Point2d> Intersect(IList<Entity> es, Line2d lx)
        {
            // Collects the points IntersectGeometry finds between lx and the drawn entities,
            // skipping unknown ones.
            IntersectGeometry g = null;
            g = new IntersectGeometry(DimTypeS, lx);
            foreach (Entity e in es)
            {
                if (e.GetType() == typeof(UnknownEntity)) continue;
                e.Draw(g);
            }
            return g.PointS;
        }

        /// <summary>
        /// 出图
        /// </summary>
        [Obsolete]
        public void PrintingEntity(Graphics g, List<Entity> es, Point2d minPt, Point2d maxPt, Rectangle size, bool zoom, int ColorMode, float LineW = 1f, float textLineW = 1f)
        {
            // Prints entities from the world box minPt..maxPt into size. With zoom, X and Y scale
            // separately to fill the rectangle. Without it, the smaller scale is used for both and
            // the picture is centred. For example, a 200 by 100 box in a 400 by 400 rectangle gets
            // scale 2, giving a 400 by 200 image placed 100 pixels down.
            double W = maxPt.X - minPt.X;
            double H = maxPt.Y - minPt.Y;
            double zW = size.Width / W;
            double zH = size.Height / H;
            double b;
            // The graphics state is saved so the clip and transform changes are undone by Restore
            // at the end.
            var state = g.Save();
            if (zoom)
            {
                g.IntersectClip(size);
                g.TranslateTransform(size.X, size.Y);
            }
            else
            {
                b = zW < zH ? zW : zH;
                W *= b;
                H *= b;
                int x = size.X + (int)((size.Width - W) / 2);
                int y = size.Y + (int)((size.Height - H) / 2);
                Rectangle rt = new Rectangle(x, y, (int)W, (int)H);
                g.IntersectClip(rt);
                g.TranslateTransform(x, y);
                zW = zH = zW < zH ? zW : zH;
            }
            Point2d ZoomNum = new Point2d(zW, zH);
            PrintingGeometry p = new PrintingGeometry(g, minPt, maxPt, ZoomNum, ColorMode, LineW, textLineW, DimTypeS);
            // A null list prints the whole document.
            if (es == null) es = EntityS;
            foreach (Entity e in es)
            {
                if (e.GetType() == typeof(UnknownEntity)) continue;
                p.SetColor(e.Color);
                e.Draw(p);
            }
            g.Restore(state);
        }

        /// <summary>
        /// 重绘事件
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            Draw();
            base.OnPaint(e);
        }

        /// <summary>
        /// 鼠标按下事件
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            // Both cursor fields take the press point, and MousePt2 becomes the anchor for
            // middle-button panning in OnMouseMove.
            Focus();
            MousePt = e.Location;
            MousePt2 = e.Location;
            if (e.Button == MouseButtons.Right)
            {
                // A right click first sends Coomad(4) to the tool. If text has been typed, it is
                // then submitted like Enter and the event ends.
                if (tool != null)
                    tool.Coomad(4);
                if (CoomString != null && CoomString != "" && tool != null)
                {//鼠标右键按下得到点
                    tool.InputString(CoomString);
                    SetMouseString("", 0);
                    return;
                }
            }
            if (e.Button == MouseButtons.Left)
            {
                if (textBox != null)
                {
                    Point3d p = GetPoint(MousePt);
                    // A left click inside the text box goes to the box. Outside it, the edit is
                    // committed as an undo record and the box is dropped, and TooL_EditText takes
                    // over when the box had an entity.
                    if (textBox.MouseFind(p))
                        textBox.MouseDown(p);
                    else
                    {
                        StartRecord();//开始撤销记录
                        RevokeModify r = textBox.End(true);
                        ClearSeleEntityS();       //清空选择内容
                        if (r != null) AddRecord(r);
                        bool isOK = textBox._entity != null;
                        textBox = null;
                        if (isOK) Operate = new TooL_EditText();
                    }
                }
                else if (tool != null)
                    tool.LMouseDown(e.Location);
                Draw();
                return;
            }
            if (e.Button == (MouseButtons.Right) && textBox == null && tool != null)
            {//鼠标右键按下
                Point pt = e.Location;
                tool.RMouseDown(pt);
            }
        }
        private void EndEdit(bool j)
        {
        }

        /// <summary>
        /// 鼠标放开事件
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            // The release is only forwarded to the tool, with no redraw here.
            if (tool != null)
            {
                Point pt = e.Location;
                tool.MouseUp(e.Button, pt);
            }
            base.OnMouseUp(e);
        }

        /// <summary>
        /// 鼠标移动事件
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // MousePt tracks every move. A left drag while a text box is open is handled by the
            // box alone.
            MousePt = e.Location;
            if (textBox != null && e.Button == MouseButtons.Left)
            {
                Point3d pt = GetPoint(MousePt);
                textBox.MouseMove(pt);
                Draw();
                return;
            }
            if (e.Button == MouseButtons.Middle)
            {
                // Middle-button pan: the offset from MousePt2 is scaled by ZoomNum into world
                // units, with Y inverted because screen Y grows downward. Moves under 3 pixels on
                // both axes are ignored and leave MousePt2 as is, so slow drags add up until they
                // pass the threshold.
                int dx = e.X - MousePt2.X;
                int dy = MousePt2.Y - e.Y;
                if (Math.Abs(dx) < 3 && Math.Abs(dy) < 3) return;
                Point pt = e.Location;
                MousePt2 = pt;
                // 向四周移动视野
                mContext.modelMatrax.Move(
                        mContext.ZoomNum * dx,
                        mContext.ZoomNum * dy, 0);
                Draw();
                Commit();
            }
            if (tool != null)
            {
                Point pt = e.Location;
                tool.MouseMove(pt);
            }
            // A full redraw happens only when something follows the cursor: dynamic entities, a
            // hint bitmap, snapping, a jig, a selected grip or a drag.
            if (DynamicEntity != null ||
                DynamicEntityS != null ||
                BitmapData != null ||
                BitmapData2 != null||
                BitmapData3!=null ||
                (openFindPoint && AllowFindPoint) ||
                (tool != null && tool.Jig!=null)||
                (SeleGrip != null || Drag != null))
                Draw();
            else
                DrawMouse();
        }

        /// <summary>
        /// 鼠标滚轮事件
        /// </summary>
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            // Zooms about the cursor. x and y are the cursor's world offset from the view centre
            // at the old scale. The view then shifts by that offset times the change in scale
            // (0.67 - 1 = -0.33, or 1.5 - 1 = 0.5), keeping the world point under the cursor in
            // place. For example, with ZoomNum 1 and the cursor 200 pixels right of centre,
            // wheeling forward gives ZoomNum 0.67 and a shift of -66 units.
            double W = this.ClientRectangle.Width;
            double H = this.ClientRectangle.Height;
            double x = mContext.ZoomNum * (e.X - W / 2);
            double y = mContext.ZoomNum * (H / 2 - e.Y);

            double NewZoomNum = 0;
            if (e.Delta > 0)
            {
                mContext.ZoomNum *= 0.67;//缩小
                NewZoomNum = -0.33;
            }
            if (e.Delta < 0)
            {
                mContext.ZoomNum *= 1.5f;//放大
                NewZoomNum = 0.5;
            }

            mContext.modelMatrax.Move(x * NewZoomNum, y * NewZoomNum, 0);
            Draw();
            // Only a plain ToolBase gets a MouseMove with the wheel position after the zoom.
            if (tool.GetType() == typeof(ToolBase))
                tool.MouseMove(e.Location);
            Commit();
            base.OnMouseWheel(e);
        }

        /// <summary>
        /// 窗体关闭时则写入文件(保存事件)
        /// </summary>
        protected virtual void OnClosed(EventArgs e)
        {
            if (DrawID != 0)
            {
                DrawID = 0;
            }
        }

        /// <summary>
        /// 鼠标进入事件
        /// </summary>
        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
        }

        /// <summary>
        /// 键盘按下事件
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            // Delete removes the whole selection as one undo group, unless a text box or a
            // selected grip is active.
            if (e.KeyData == Keys.Delete && textBox == null && SeleGrip == null && SeleEntityS.Count > 0)
            {//Delet键
                StartRecord();//通知创建新撤销记录
                Remove(SeleEntityS.ToArray());
                EndRecord();
                return;
            }
            else if (e.KeyData == System.Windows.Forms.Keys.Escape)
            {//ESC键
                // Escape goes to the tool first, then resets to a plain tool and clears the
                // selection.
                if (tool != null) tool.OnKeyDown(e.KeyCode);    // 先调用操作中的ESC键
                Operate = null;
                ClearSeleEntityS();        // 清空
                Draw();
                return;
            }
            else if (e.KeyData == (System.Windows.Forms.Keys.ShiftKey | Keys.Shift))
            {//shift键
                return;
            }
            else if (textBox != null)
            {//文本框方向
                // While a text box is open, copy, paste, cut and the left and right arrows are
                // passed as codes 1, 2, 3, 37 and 39. Other keys fall through to the base handler.
                if (e.Control && e.KeyCode == Keys.C)
                { textBox.KeyDown(1); return; }
                else if (e.Control && e.KeyCode == Keys.V)
                { textBox.KeyDown(2); Draw(); return; }
                else if (e.Control && e.KeyCode == Keys.X)
                { textBox.KeyDown(3); Draw(); return; }
                else if (e.KeyCode == Keys.Left)
                { textBox.KeyDown(37); Draw(); return; }
                else if (e.KeyCode == Keys.Right)
                { textBox.KeyDown(39); Draw(); return; }
            }
            else if (isAcceptInput)
            {
                // Enter, or space after some typed text, submits the text to the tool and clears
                // it. Space with nothing typed goes to the tool as a key.
                if (e.KeyValue == 13 || (CoomString != "" && e.KeyValue == 32))
                {//键盘Enter键换行和空格换行


                    if (CoomString != "" && tool != null)
                        tool.InputString(CoomString);
                    SetMouseString("", 0);                //打开输入长度

                }
                else if (e.KeyValue == 32 && CoomString == "")
                {// 空格键按下
                    tool.OnKeyDown(e.KeyCode);
                }
                else if (e.KeyValue == 8)
                {//键盘BackSapce键移除数据

                    SetMouseString("", 2);                 //从CoomString字符串移除数据
                }
                else if (char.IsNumber((char)e.KeyValue) || char.IsLetter((char)e.KeyValue) || e.KeyValue == 32 || e.KeyValue == 96)
                {
                    // Letters, digits, space and key value 96 are turned into characters with
                    // MapVirtualKey and appended to the typed text; map type 2 in the Win32 API
                    // gives the character a virtual key produces.
                    int c = Windows.MapVirtualKey((uint)e.KeyValue, 2);    //键盘位置
                    string st = Convert.ToChar(c).ToString();
                    SetMouseString(st, 1);
                }
                else if (tool != null)
                    tool.OnKeyDown(e.KeyCode);
            }
            base.OnKeyDown(e);
        }

        /// <summary>
        /// 键盘向下事件
        /// </summary>
        protected override void OnPreviewKeyDown(PreviewKeyDownEventArgs e)
        {
            // Arrow keys are marked as input keys so they reach OnKeyDown instead of moving focus.
            if (e.KeyCode == Keys.Left || e.KeyCode == Keys.Right || e.KeyCode == Keys.Up || e.KeyCode == Keys.Down)
            {
                e.IsInputKey = true;//接收方向键
            }
            base.OnPreviewKeyDown(e);
        }

        /// <summary>
        /// 双击事件
        /// </summary>
        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            if (e.Button == MouseButtons.Middle)
            {//鼠标中键则全屏显示
                ShowAll();
            }
            else if (e.Button == MouseButtons.Left && tool != null)
            {//需要给工具操作组添加操作
                tool.MouseDoubleClick(e);

            }
        }

        /// <summary>
        /// 截取字符串
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            // On message 0x0281 with WParam 1, the input-method context saved in SnowDraw_Load is
            // associated with the control again.
            if (m.Msg == 0x0281)
            {
                if (m.WParam.ToInt32() == 1)
                {
                    Windows.ImmAssociateContext(this.Handle, m_hImc);
                }
            }
            // Every message is also offered to an open text box, and the view is redrawn when the
            // box takes it as input. The base handler still runs afterwards.
            if (textBox != null && textBox.InputText(ref m, ModifierKeys))
                Draw();
            base.WndProc(ref m);
        }

        /// <summary>
        /// 控件尺寸改变事件
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            Commit();
        }

        /// <summary>
        /// 鼠标经过事件
        /// </summary>
        protected override void OnMouseHover(EventArgs e)
        {
        }

        /// <summary>
        /// 键盘动态显示
        /// </summary>
        [Obsolete]
        public void SetMouseString(string txt, int n)
        {
            //n=0为赋值
            //n=1为从CoomString字符串类追加数据
            //n=2为从CoomString字符串类移除数据
            BitmapData = null;
            // The hint bitmap is cleared first. Without isAcceptInput nothing else changes and no
            // redraw happens.
            if (isAcceptInput)
            {
                if (n == 0)
                    CoomString = txt;
                if (n == 1)
                    CoomString = CoomString + txt;
                // Removal stops at a trailing newline, so a '\n' at the end cannot be erased this
                // way. Newlines are shown as spaces in the bitmap.
                if (n == 2 && CoomString.Length > 0 && CoomString[CoomString.Length - 1] != '\n')
                    CoomString = CoomString.Remove(CoomString.Length - 1);
                if (CoomString != "")
                {//根据字符串形成位图
                    BitmapData = null;
                    BitmapData = Utility.ToArray(CoomString.Replace('\n', ' '));
                }
                Draw();   //显示字符串位图
            }
        }


        private static void SetFindPoint(SnowDraw doc, CatchPoint pt)
        {//在显示本地线程设置捕捉图标的显示状态
            // Compares the old and new snap names, so the hint is rebuilt and the view redrawn
            // only when the name changes; moving between two snap points with the same name just
            // swaps findPoint.
            string txt = doc.findPoint == null ? "" : doc.findPoint.name;
            string txt2 = pt == null ? "" : pt.name;
            doc.findPoint = pt;
            if (txt != txt2)
            {
                doc.BitmapData2 = Utility.ToArray(txt2);   //捕捉位图显示
                doc.Draw();
            }
        }

        /// <summary>
        /// 设置坐标提示字符串
        /// </summary>
        [Obsolete]
        public void SetMouseString3(string txt)
        {
            // An empty or null text clears the coordinate hint, and the view is redrawn in every
            // case.
            BitmapData3 = null;
            if (txt != null && txt != "")
            {
                BitmapData3 = Utility.ToArray(txt);
            }
            Draw();
        }

        /// <summary>
        /// 设置.
        /// </summary>
        internal void SetAcceptInput(bool tf)
        {
            // Changing the input mode discards any typed text and its hint.
            isAcceptInput = tf;
            BitmapData = null;
            CoomString = "";
        }

        /// <summary>
        /// 可以设置退出命令
        /// </summary>
        [Obsolete]
        public void Awaken()
        {
        }

        /// <summary>
        /// 命令错误
        /// </summary>
        [Obsolete]
        public void CoomWhile(PromptResult op)
        {
            // Blocks by pumping window messages until the result's Event becomes null or the
            // control is disposed.
            while (op.Event != null)//
            {
                if (this.IsDisposed) return;
                Application.DoEvents();
            }
        }

        /// <summary>
        /// 如果工具集控制器未启动，则当前线程阻塞在数据输入相应工具类中
        /// </summary>
        [Obsolete]
        public PromptPointResult UGetPoint(string txt, Point3d sp)   //输入坐标
        {
            // Installs a point-picking tool bound to op, with a prompt and base point, then waits
            // in CoomWhile until op's Event is null.
            PromptPointResult op = new PromptPointResult(new AutoResetEvent(false));//
            setTool(new Result_GetPoint(op, txt, sp));//传入动态提示
            CoomWhile(op);
            return op;
        }

        /// <summary>
        /// 不用动态输入得到点
        /// </summary>
        [Obsolete]
        public PromptPointResult UGetPoint(string txt)
        {
            PromptPointResult op = new PromptPointResult(new AutoResetEvent(false));//
            setTool(new Result_GetPoint(op, txt));//传入动态提示
            CoomWhile(op);
            return op;
        }

        /// <summary>
        ///  选择图元集合
        /// </summary>
        [Obsolete]
        public PromptEntitySResult UGetEntityS(string txt, Func<Entity, bool> filter)
        {
            // The selection is cleared first, before the selection tool is installed.
            ClearSeleEntityS();
            PromptEntitySResult PE = new PromptEntitySResult(new AutoResetEvent(false));
            setTool(new Result_SelectEntityS(PE, txt, filter));
            CoomWhile(PE);
            return PE;
        }

        /// <summary>
        ///  恢复默认操作
        /// </summary>
        private void _Reduction()
        {
            // Like Reduction, but keeps the current tool and also resets StartFindPoint.
            MouseEntity = null;
            SetCursor(3);
            foreach (Entity e in SeleEntityS)  // SeleEntityS集合中保存的图元不能有双份
                e.isSelected = false;
            Grips.Clear();
            GripPanels.Clear();
            DynamicEntity = null;
            DynamicEntityS = null;
            SeleGrip = null;
            EndFindPoint();
            StartFindPoint = null;
            if (textBox != null)
            {
                textBox.End(false);
                ClearSeleEntityS();    //清空选择内容
                textBox = null;
            }
            CoomString = "";
            BitmapData = null;
            BitmapData2 = null;
            BitmapData3 = null;
            Draw();
        }

        /// <summary>
        /// Static forwards to the instance members that take the document as their first argument;
        /// _AddEntity repaints only when draw is true.
        /// </summary>
        internal static void _AddEntity(SnowDraw doc, Entity e,bool draw)
        {
            doc.AddEntity(e);
            if(draw)doc.Draw();
        }
        internal static void _AddEntitys(SnowDraw doc, IList<Entity> es)
        {
            doc.AddEntityS(es);
        }
        internal static void _Remove(SnowDraw doc, Entity e)
        {
            doc.Remove(e);
        }
        internal static void _Removes(SnowDraw doc, IList<Entity> es)
        {
            doc.Remove(es);
        }
        /// <summary>
        /// Unlike setTool, the old tool's LoseFocus runs before the new tool initializes,
        /// ThePreviousTool is not updated, StartFindPoint is kept and the view is redrawn.
        /// </summary>
        internal static void _SetTool(SnowDraw doc, ToolBase t)
        {
            doc.MouseEntity = null;
            doc.SetAcceptInput(false);  // 关闭输入允许
            doc.OpenFindPoint(false);   // 关闭自动捕捉
            doc.DynamicEntityS = null;  // 动态图元是一个临时的显示集,随着操作的转移该集合应该被销毁
            doc.DynamicEntity = null;
            doc.BitmapData2 = null;
            doc.SetMouseString3("");
            doc.SetCursor(3);
            if (doc.tool != null) doc.tool.LoseFocus();
            if (t != null)
            {
                t.doc = doc;
                if (!t.Initialization()) t = null;
            }
            if (t == null)
            {
                t = (ToolBase)Activator.CreateInstance(doc.defaultTool);
                t.doc = doc;
                t.Initialization();
            }
            doc.tool = t;
            doc.Draw();
        }
        internal static void _Draw(SnowDraw doc)
        {
            doc.Draw();
        }
        internal static void _ShowAll(SnowDraw doc)
        {
            doc.ShowAll();
        }
        internal static void _Commit(SnowDraw doc)
        {
            doc.Commit();
        }
        internal static void _StartRecord(SnowDraw doc)
        {
            doc.StartRecord();
        }
        internal static void _EndRecord(SnowDraw doc)
        {
            doc.EndRecord();
        }
        internal static void _AddRecord(SnowDraw doc, Revoke r)
        {
            doc.AddRecord(r);
        }
        internal static void _ClearSeleEntityS(SnowDraw doc)
        {
            doc.ClearSeleEntityS();
        }
        internal static void _RemoveSeleEntityS(SnowDraw doc, Entity e)
        {
            doc.ClearSeleEntityS(e);
        }
        internal static void _ForEach(SnowDraw doc, Action<Entity> F)
        {
            doc.ForEach(F);
        }
        internal static Point3d _FindPoint(SnowDraw doc)
        {
            return doc.FindPoint();
        }
        internal static void _SetBeginPoint(SnowDraw doc, CatchPoint pt)
        {
        }
        internal static List<Entity> _FindEntityAll(SnowDraw doc, Point3d spt, Point3d ept, bool isL, Func<Entity, bool> filter)
        {
            Point pt = doc.FormPoint(spt);
            Point pt2 = doc.FormPoint(ept);
            // Box selection over all entities, visible or not: findAll is true and isOne false,
            // and the box comes from the two world corners converted to screen space.
            return doc.Select(isL,false,new Bounds(pt,pt2),filter,true);
        }
        internal static void _Created(SnowDraw doc, Entity e)
        {
            doc.Created(e);
        }
        internal static Entity[] _PresentSele(SnowDraw doc)
        {
            // Returns null for an empty selection, otherwise an array copy.
            if (doc.SeleEntityS.Count == 0) return null;
            return doc.SeleEntityS.ToArray();
        }
        internal static void __MoveMeasure(Entity e, Point3d pt)
        {
        }
        internal static void __DrawMeasure(object dc)
        {
        }


        /// <summary>
        /// 读取dwg文件
        /// </summary>
        /// <param name="name">dwg文件路径</param>
        public bool OpenDwg(string name)
        {
            Snow.DWG.DWGOpen dwgOpen = new Snow.DWG.DWGOpen();
            // If the file cannot be opened, nothing in the document changes and false is returned.
            if (!dwgOpen.Open(name)) return false;
            SetCursor(3);//设置光标
            ClearSeleEntityS();
            SeleEntitySFast = null;
            SetState();
            // The undo history refers to the entities of the drawing being replaced.
            L_RevokeS.Clear();
            R_RevokeS.Clear();
            CurrentRevoke = null;
            // The existing EntityS and DimTypeS objects are emptied and refilled in place, so
            // other holders of these references see the new drawing.
            EntityS.Clear();        //清空已存在的图元集
            DimTypeS.Clear();       //清空标注样式
            dwgOpen.ReadDimensionStyle(DimTypeS);   //读取标注样式
            dwgOpen.ReadEntityS(EntityS);     //读取0段图元集
            foreach (Entity e in EntityS)
                e.setDoc(this);
            ShowAll();
            return true;
        }

        /// <summary>
        /// 保存为plt,dwg,dxf,dgn所有文件,但之前执行DFile()
        /// </summary>
        /// <param name="pth">图纸路径</param>
        public void SaveDWG(string pth)
        {
            // The static DWG.DWGOpen.DFilel call runs before each save.
            Snow.DWG.DWGOpen.DFilel();
            SaveDWG2(pth);
        }
        private void SaveDWG2(string pth)
        {
            // Each visible, known entity is sent to the DWG writer and also drawn into a
            // GeometryRegion, so the extents passed to Write cover just the saved entities.
            Snow.DWG.DWGGeometry dwggeometry = new Snow.DWG.DWGGeometry(this);
            GeometryRegion geometry = new GeometryRegion(DimTypeS, true);
            foreach (Entity e in EntityS)
            {
                //在这里可以判断说显示的图元才保存
                if (!e.Hidden&&!(e is UnknownEntity))
                {
                    dwggeometry.SetMode(GMode.None);
                    dwggeometry.Draw(e);
                    e.Draw(geometry);
                }
            }
            dwggeometry.Write(pth, geometry.Bound.LBPoint, geometry.Bound.RTPoint);
        }

        /// <summary>
        /// dwg文件的版本转换
        /// </summary>
        public static void VersionConversion()
        {
            Snow.DWG.DWGOpen.DFilel();
            VersionConversion2();
        }

        private static void VersionConversion2()
        {
            Snow.DWG.DWGTransformation.Transform();
        }

        internal static void _ReceiveInput(SnowDraw dc, EditTextBox e)
        {
            // Switches to text editing: the tool is reset to a plain one, the box becomes active
            // and cursor type 4 is shown.
            dc.Operate = null;
            dc.textBox = e;
            dc.SetCursor(4);
            dc.Draw();
        }
        /// <summary>
        /// Signature of a command, which receives the Editor created for its thread.
        /// </summary>
        public delegate void CommandVoid(Editor t);
        /// <summary>
        /// A handler sets Cancel in the args to keep the entity in the document.
        /// </summary>
        public delegate void RemoveEvent(Entity sender, System.ComponentModel.CancelEventArgs e);
        /// <summary>
        /// Receives the current selection list, or null just before the selection is cleared.
        /// </summary>
        public delegate void SeleEntityChangedEvent(List<Entity> sender);
        #region 废弃的数据

        /// <summary>
        /// 明白鼠标处于状态和点击状态
        /// </summary>
        public Action<Geometry> EndDraw;
        /// <summary>
        /// Called with the drawing geometry at the start of Draw, and with the snap geometry in
        /// _FindPoint before entities are tested, where a catch point it sets ends the search.
        /// </summary>
        public Action<Geometry> StartDraw;
        /// <summary>
        /// 当前正在操作的图元
        /// </summary>
        [Obsolete]
        public Entity DynamicEntity;
        /// <summary>
        /// Temporary entities drawn by Draw after the grips; tool changes set it to null.
        /// </summary>
        [Obsolete]
        public List<Entity> DynamicEntityS;         // 不稳定说明这里不能添加动态标记
        /// <summary>
        /// 标注样式集合
        /// </summary>
        [Obsolete]
        public Dictionary<string, DimType> DimTypeS;
        [Obsolete]
        public string DefaultLayer = "";        // DefaultLayer可以是图层集合
        internal bool _ShowMode = false;        // 低清模式
        internal int[] Viewport;     // 视口数组
        /// <summary>
        /// Entities found on screen by the last Commit2 run; the SeleEntity overloads pick from it
        /// under a lock.
        /// </summary>
        internal List<Entity> ShowEntityS;  // 动态体

        internal Entity MouseEntity;         // 鼠标点击重叠图元表
        /// <summary>
        /// Last cursor position in client pixels, set on mouse down and mouse move.
        /// </summary>
        internal Point MousePt;                     // 鼠标屏幕坐标
        internal System.ComponentModel.Container components = null;
        /// <summary>
        /// Tool receiving mouse and keyboard input, set through Operate, setTool or _SetTool.
        /// </summary>
        internal ToolBase tool;                          // 默认操作
        internal object ThePreviousTool = null;   // 前置操作
        /// <summary>
        /// Thread running Commit2 while it works, otherwise null.
        /// </summary>
        internal Thread SetShowEntityS_Thread = null;// 动态显示本地线程
        internal List<Type> RegisterTypeS;

        /// <summary>
        /// Undo groups, newest last, at most 20.
        /// </summary>
        private List<RevokeList> L_RevokeS;
        /// <summary>
        /// Redo groups filled by PushRecord; they are emptied when a drawing is loaded or
        /// ClearRecord runs.
        /// </summary>
        private List<RevokeList> R_RevokeS;
        /// <summary>
        /// Group receiving AddRecord calls between StartRecord and EndRecord; null while closed.
        /// </summary>
        private RevokeList CurrentRevoke;     // 当前队列

        private uint DrawID;//出图id
        [Obsolete()]
        public bool AllowFindPoint;
        /// <summary>
        /// Set only by OpenFindPoint; together with AllowFindPoint it makes mouse moves redraw.
        /// </summary>
        private bool openFindPoint = false;  // 可以找点 实例化后变false
        [Obsolete()]
        public Type defaultTool;// 默认操作工具

        /// <summary>
        /// Anchor point for middle-button panning.
        /// </summary>
        protected Point MousePt2;

        /// <summary>
        /// Whether keys are collected as typed text; SetAcceptInput changes it and clears the text.
        /// </summary>
        internal bool isAcceptInput = false;
        #endregion

    }
}
