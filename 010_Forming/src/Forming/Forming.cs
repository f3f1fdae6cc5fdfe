/*
 * Hosts a 2D figure editor as a WinForms control that owns the figures, view transform, selection,
 * grips, jig, snap marker, text edit and undo history. Mouse and key events go to the current
 * MouseTool or pan, zoom, drag or edit text directly, and most end in RedrawCanvas, which paints
 * every layer through DrawContent into a buffer. Adds and deletes go through PushActions, which
 * stores inverse actions with the view matrix as one ActionBatch in History. Named commands run on
 * a separate thread that receives an Editor wrapper. Figures, View, History and the helpers are
 * created in Forming_Load; most handlers return early while Entitys is null.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Drawing.Design;
using Rendering;
using MouseTools;
using PointMarkers;
using SnapThreading;
using FigureDragging;
using TextEditing;
using EditorActions;
using ActionBatches;
using UndoActions;
using AddFigureActions;
using RemoveFigureActions;

namespace Forming
{
    public class Forming: UserControl
    {
        internal GraphicsRenderer View;
        internal FigureCollection Figures;
        internal List<Figure> SelectedFigures;
        /// <summary>
        /// Copy of the selection taken by Command before CancelOperations(31) empties
        /// SelectedFigures, so a command can still see what was selected.
        /// </summary>
        internal Figure[] SelectionSnapshot;
        internal List<Grip> Grips;
        /// <summary>
        /// Grip drawn with highlight 2 in DrawContent; if it has a DragCopy, that copy is drawn in
        /// the owner's color.
        /// </summary>
        internal Grip HotGrip;
        internal MouseTool InputTool;
        internal DrawJig ActiveJig;
        /// <summary>
        /// Snap marker drawn at its world location with its label near the cursor; DrawContent
        /// locks on the marker object while drawing it.
        /// </summary>
        internal SnapMarker Preview;
        internal SnapWorker Overlay;
        internal Pointf? PendingPoint;
        /// <summary>
        /// Replaced by a fresh FigureDragger on every CancelOperations call, which drops any drag
        /// in progress.
        /// </summary>
        internal FigureDragger SelectionState;
        internal EditableText ActiveEdit;
        internal UndoManager History;
        internal int GripSize;
        /// <summary>
        /// Set on mouse down and moved along with each middle-button pan step; it is the base point
        /// for the 2-pixel movement thresholds in OnMouseMove.
        /// </summary>
        private Point lastMouseLocation;
        private FormingSoonDeleteEventHandler soonDeleteEntity;
        private FormingFinishDeleteEventHandler finishDeleteEntity;
        /// <summary>
        /// StartDraw and EndDraw run before and after the figures both when painting and when
        /// GetFiguresBounds measures with a BoundsMonitor, so whatever they draw through the given
        /// Monitor also counts toward the extent used by ShowAll.
        /// </summary>
        public Action<FigureCollection, Monitor> StartDraw;
        public Action<FigureCollection, Monitor> EndDraw;
        /// <summary>
        /// Input-method context taken from the window handle in Forming_Load and associated with it
        /// again in WndProc.
        /// </summary>
        private IntPtr imeContext;
        /// <summary>
        /// Text bitmap drawn 20 pixels right of and below the cursor while no snap marker is shown;
        /// cursorImage takes precedence when both are set.
        /// </summary>
        private Bitmap backgroundImage;
        private Bitmap cursorImage;
        /// <summary>
        /// Command handlers keyed by lower-cased, trimmed names.
        /// </summary>
        private Dictionary<string, ParameterizedThreadStart> commands;
        /// <summary>
        /// The single running command thread; it is aborted before another command starts, when
        /// Entitys is replaced and on Dispose.
        /// </summary>
        private Thread commandThread;
        private IContainer components;
        private bool selectOne;
        private ToolStripDropDown toolStrip;

        /// <summary>
        /// Raised by DeleteFigures after the figures are deselected but before they are removed.
        /// </summary>
        public event FormingSoonDeleteEventHandler SoonDeleteEntity
        {
			[MethodImpl(MethodImplOptions.NoInlining)]
            add
            {
                FormingSoonDeleteEventHandler previous;
                FormingSoonDeleteEventHandler current = soonDeleteEntity;
                // Retries until no other thread changed the field between the read and the
                // exchange, so concurrent add and remove calls do not overwrite each other's
                // handlers.
                do
                {
                    previous = current;
                    FormingSoonDeleteEventHandler value2 = (FormingSoonDeleteEventHandler)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref soonDeleteEntity, value2, previous);
                }
                while (current != previous);
            }
			[MethodImpl(MethodImplOptions.NoInlining)]
            remove
            {
                FormingSoonDeleteEventHandler previous;
                FormingSoonDeleteEventHandler current = soonDeleteEntity;
                do
                {
                    previous = current;
                    FormingSoonDeleteEventHandler value2 = (FormingSoonDeleteEventHandler)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref soonDeleteEntity, value2, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Raised by DeleteFigures after removal and after the undo step is recorded; its accessors
        /// use the same compare-and-swap loop.
        /// </summary>
        public event FormingFinishDeleteEventHandler FinishDeleteEntity
        {
			[MethodImpl(MethodImplOptions.NoInlining)]
            add
            {
                FormingFinishDeleteEventHandler previous;
                FormingFinishDeleteEventHandler current = finishDeleteEntity;
                do
                {
                    previous = current;
                    FormingFinishDeleteEventHandler value2 = (FormingFinishDeleteEventHandler)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref finishDeleteEntity, value2, previous);
                }
                while (current != previous);
            }
			[MethodImpl(MethodImplOptions.NoInlining)]
            remove
            {
                FormingFinishDeleteEventHandler previous;
                FormingFinishDeleteEventHandler current = finishDeleteEntity;
                do
                {
                    previous = current;
                    FormingFinishDeleteEventHandler value2 = (FormingFinishDeleteEventHandler)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref finishDeleteEntity, value2, previous);
                }
                while (current != previous);
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        public void Revoke()
        {
            History.Undo();
            // 31 sets all five CancelOperations bits, clearing grips, selection, text edit,
            // background text and snap marker, which may refer to figures the history step just
            // added or removed.
            CancelOperations(31u);
            RedrawCanvas();
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        public void Redo()
        {
            History.Redo();
            // Same full reset as Revoke, for the same reason.
            CancelOperations(31u);
            RedrawCanvas();
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        public Forming()
        {
            SelectedFigures = new List<Figure>();
            Grips = new List<Grip>();
            PendingPoint = null;
            GripSize = 10;
            commands = new Dictionary<string, ParameterizedThreadStart>();
            // InitializeComponent only hooks Forming_Load; the view, collection and helpers are
            // created there, not in the constructor.
            InitializeComponent();
            SelectOne = false;
        }

        public FigureCollection Entitys
        {
			[MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Figures;
            }
			[MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                // Before Forming_Load has created History, the setter returns without assigning
                // anything, and Load then installs its own empty list.
                Focus();
                if (History == null)
                {
                    return;
                }
                // Undo entries refer to figures of the old collection, so history is cleared
                // before the new collection is swapped in.
                History.ClearHistory();
                CancelOperations(31u);
                if (Overlay != null)
                {
                    Overlay.Stop();
                    // The snap worker is restarted only if one already exists.
                    Overlay = new SnapWorker(this);
                }
                if (commandThread != null)
                {
                    commandThread.Abort();
                    commandThread = null;
                }
                Figures = value;
            }
        }
        public bool SelectOne
        {
			[MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return selectOne;
            }
			[MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                selectOne = value;
            }
        }
        public ToolStripDropDown ToolStrip
        {
			[MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return toolStrip;
            }
			[MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                toolStrip = value;
            }
        }

		[Browsable(false)]
        public Figure[] SelectionSets
        {
			[MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Returns a copy, so callers cannot change the internal selection list.
                return SelectedFigures.ToArray();
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        private void Forming_Load(object sender, EventArgs e)
        {
            // At design time nothing is created, and OnPaint likewise skips drawing.
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
            {
                return;
            }
            // Background erasing is skipped because DrawContent clears and repaints the whole
            // client area itself.
            SetStyle(ControlStyles.Opaque | ControlStyles.AllPaintingInWmPaint, true);
            imeContext = MathUtil.ImmGetContext(Handle);
            View = new GraphicsRenderer();
            // Assigns the field directly, bypassing the Entitys setter and its history reset.
            Figures = new FigureCollections.FigureList();
            // The font loader is a shared instance created only once across controls.
            if (Cad.TextRendering.TextFontLoader.Instance == null)
            {
                Cad.TextRendering.TextFontLoader.Instance = new Cad.TextRendering.TextFontLoader();
            }
            InputTool = new MouseTool(this);
            SelectionState = new FigureDragger(this);
            History = new UndoManager(this);
            Overlay = new SnapWorker(this);
            LineCommands.LineCommand.Register(this);
            // Stored under the normalized name "delete".
            AddCommand("Delete", DeleteCommand);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void AddFigure(Figure a)
        {
            // A null figure or missing collection records nothing.
            if (Entitys == null || a == null)
            {
                return;
            }
            Entitys.Add(a);
            a.ownerDocument = this;
            // The undo step holds a RemoveFigureAction, so Undo removes the figure and the inverse
            // it returns re-adds it on Redo.
            PushActions(new[] { a }, f => new RemoveFigureAction(f));
        }

        /// <summary>
        /// Records one undo step: undoing it applies make's action to each figure, redoing its inverse.
        /// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
        void PushActions(IList<Figure> es, Func<Figure, UndoableAction> make)
        {
            // Captures the view transform current at recording time; ApplyAll restores it when the
            // step is undone or redone. Three figures produce one batch of three actions, undone
            // together.
            var batch = new ActionBatch(View.Transform, es.Count);
            for (int i = 0; i < es.Count; i++)
                batch[i] = make(es[i]);
            History.PushAction(batch);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void AddFigures(IList<Figure> es)
        {
            // An empty list adds nothing and records no undo step.
            if (Entitys == null || es == null || es.Count == 0)
            {
                return;
            }
            Entitys.AddRange(es);
            foreach (Figure item in es)
            {
                item.ownerDocument = this;
            }
            // One batch for the whole list, so a single Undo removes all of them.
            PushActions(es, f => new RemoveFigureAction(f));
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        public void Clear()
        {
            // Removes every figure without recording an undo step.
            CancelOperations(31u);
            Entitys.Clear();
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        public void ForEach(Func<Figure, bool> f)
        {
            Entitys.ForEach(f);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
            {
                return;
            }
            DrawContent(e.Graphics);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void DrawContent(Graphics a)
        {
            if (Entitys == null || View == null)
            {
                return;
            }
            // All drawing goes to this buffer; Render copies it to the target surface at the end,
            // so partly drawn frames are never shown.
            BufferedGraphics bufferedGraphics = BufferedGraphicsManager.Current.Allocate(a, ClientRectangle);
            Graphics graphics;
            System.Drawing.Drawing2D.GraphicsContainer container = bufferedGraphics.Graphics.BeginContainer();
            // The parameter is reassigned to the buffer's Graphics, so later drawing through it
            // also lands in the buffer.
            graphics = (a = bufferedGraphics.Graphics);
            // World rectangle covered by the client area, recomputed on each paint so it follows
            // pan and zoom.
            View.viewBound = new Boundf(View.DeviceToWorld(default(Point)), View.DeviceToWorld(new Point(Width, Height)));
            View.AttachCanvas(graphics);
            View.ClearCanvas(BackColor);
            // Layer order: background, StartDraw, figures, EndDraw, drag preview, grips, jig, hot
            // grip copy, text edit, then snap marker or cursor text, so later layers cover earlier
            // ones.
            if (StartDraw != null)
            {
                StartDraw(Entitys, View);
            }
            DrawFigures(View);
            if (EndDraw != null)
            {
                EndDraw(Entitys, View);
            }
            if (SelectionState != null)
            {
                SelectionState.DrawPreview(View);
            }
            if (Grips.Count > 0)
            {
                // Grip world positions are converted to device points first; each grip is then
                // drawn with a pure translation to its point, so its shape is in pixel offsets and
                // stays the same size at any zoom.
                Point[] array = new Point[Grips.Count];
                for (int i = 0; i < Grips.Count; i++)
                {
                    array[i] = View.WorldToDevice(Grips[i].Point);
                }
                Grap grap = new Grap(graphics);
                for (int j = 0; j < Grips.Count; j++)
                {
                    if (HotGrip != null)
                    {
                        // Highlight 2 marks the hot grip; all others get 0.
                        grap.Highlight = (HotGrip.Equals(Grips[j]) ? 2 : 0);
                    }
                    else
                    {
                        grap.Highlight = 0;
                    }
                    graphics.Transform = new System.Drawing.Drawing2D.Matrix(1f, 0f, 0f, 1f, array[j].X, array[j].Y);
                    // Grips of a figure being dragged, which has bit 1 set, are not drawn.
                    if ((Grips[j].Owner.flags & 1) == 0)
                    {
                        Grips[j].WorldDraw(grap);
                    }
                }
                View.AttachCanvas(graphics);
            }
            // The jig uses the current screen cursor, not a mouse event position, so it also
            // follows when the redraw comes from a key or a timer-free repaint.
            Pointf worldpoint = View.DeviceToWorld(GetCursorLocation());
            if (ActiveJig != null)
            {
                ActiveJig.WorldDraw(worldpoint, View);
            }
            if (HotGrip != null && HotGrip.DragCopy != null)
            {
                View.SetColor(HotGrip.Owner.Color);
                HotGrip.DragCopy.InvokeDraw(View);
            }
            if (ActiveEdit != null)
            {
                ActiveEdit.Draw(View);
            }
            Point point = GetCursorLocation();
            if (Preview == null)
            {
                // Without a snap marker, the cursor image or else the background text is drawn 20
                // pixels right of and below the cursor.
                if (backgroundImage != null || cursorImage != null)
                {
                    a.Transform = new System.Drawing.Drawing2D.Matrix(1f, 0f, 0f, 1f, point.X + 20, point.Y + 20);
                    if (cursorImage != null)
                    {
                        a.DrawImage(cursorImage, default(Point));
                    }
                    else
                    {
                        a.DrawImage(backgroundImage, default(Point));
                    }
                }
            }
            else
            {
                // Monitor.Enter with lockTaken ensures Exit runs only if the lock was acquired,
                // even when drawing throws.
                bool lockTaken = false;
                object lockTarget = Preview;
                try
                {
                    System.Threading.Monitor.Enter(lockTarget, ref lockTaken);
                    Point point2 = View.WorldToDevice(Preview.Location);
                    a.Transform = new System.Drawing.Drawing2D.Matrix(1f, 0f, 0f, 1f, point2.X, point2.Y);
                    Grap grap2 = new Grap(a);
                    Preview.WorldDraw(grap2);
                    // The label bitmap is built on every paint and disposed right after drawing.
                    Bitmap bitmap = MathUtil.CreateTextBitmap(Preview.Label);
                    if (bitmap != null)
                    {
                        a.Transform = new System.Drawing.Drawing2D.Matrix(1f, 0f, 0f, 1f, point.X + 20, point.Y + 20);
                        a.DrawImage(bitmap, default(Point));
                        bitmap.Dispose();
                    }
                }
                finally
                {
                    if (lockTaken)
                    {
                        System.Threading.Monitor.Exit(lockTarget);
                    }
                }
            }
            // The canvas is detached and the container ended before Render copies the buffer; then
            // both the buffer Graphics and the buffer are disposed.
            View.DetachCanvas();
            bufferedGraphics.Graphics.EndContainer(container);
            bufferedGraphics.Render();
            a.Dispose();
            bufferedGraphics.Dispose();
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void RedrawCanvas()
        {
            if (Entitys == null)
            {
                return;
            }
            // Paints at once through a new Graphics instead of waiting for a paint message.
            using (Graphics a = CreateGraphics())
            {
                DrawContent(a);
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (Entitys == null)
            {
                return;
            }
            // Finish returns true only if a drag target existed, so a plain click without a drag
            // does not redraw.
            if (SelectionState.Finish())
            {
                RedrawCanvas();
            }
            base.OnMouseUp(e);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (Entitys == null)
            {
                return;
            }
            lastMouseLocation = e.Location;
            // A left click while text is being edited either moves the caret or, if it lands
            // outside the text, commits the edit and ends it; the tool gets no event in that case.
            if (e.Button == MouseButtons.Left && ActiveEdit != null)
            {
                if (!ActiveEdit.TryPlaceCaret(View.DeviceToWorld(e.Location)))
                {
                    ActiveEdit.Commit(this, true);
                    ActiveEdit = null;
                }
                RedrawCanvas();
            }
            else
            {
                InputTool.OnMouseDown(e);
            }
            base.OnMouseDown(e);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (Entitys == null)
            {
                return;
            }
            // Anything that follows the cursor (background or cursor text, jig, snap marker)
            // forces a redraw on every move.
            bool flag = backgroundImage != null || cursorImage != null || ActiveJig != null || Preview != null;
            if (e.Button == MouseButtons.Middle)
            {
                int num = e.X - lastMouseLocation.X;
                int num2 = e.Y - lastMouseLocation.Y;
                // The pan is applied only once the pointer is more than 2 pixels from the last
                // step on either axis; small moves accumulate, e.g. three 1-pixel moves give one
                // 3-pixel pan.
                if (Math.Abs(num) > 2 || Math.Abs(num2) > 2)
                {
                    lastMouseLocation = e.Location;
                    // The pixel delta is composed onto the view transform as a translation.
                    View.Transform = View.Transform * MatrixF.Translation(num, num2);
                    flag = true;
                }
            }
            else if (e.Button == MouseButtons.Left && ActiveEdit != null)
            {
                ActiveEdit.ExtendSelectionTo(View.DeviceToWorld(e.Location));
                flag = true;
            }
            else if (Math.Abs(lastMouseLocation.X - e.X) > 2 || Math.Abs(lastMouseLocation.Y - e.Y) > 2)
            {
                bool flag2 = InputTool.OnMouseMove(e);
                if (flag2)
                {
                    flag = flag2;
                }
            }
            base.OnMouseMove(e);
            if (flag)
            {
                RedrawCanvas();
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if (Entitys == null)
            {
                return;
            }
            float num = 1f;
            // A notch of +120 zooms by 1.5 and -120 by 0.67; any other delta gives factor 1, which
            // redraws without zooming.
            if (e.Delta == 120)
            {
                num = 1.5f;
            }
            else if (e.Delta == -120)
            {
                num = 0.67f;
            }
            float num2 = View.Scale;
            float num3 = num2 * num;
            // The resulting scale must stay within 0.002 to 20; a step past either end is refused
            // rather than clamped, e.g. 10 × 1.5 = 15 is applied but 15 × 1.5 = 22.5 is not.
            if (!(num3 < 0.002f || num3 > 20f))
            {
                // The zoom is centered on the cursor point, so the world point under the mouse
                // stays in place.
                View.Transform = View.Transform * MatrixF.Scale(num, num, new PointF(e.X, e.Y));
                RedrawCanvas();
                base.OnMouseWheel(e);
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            if (Entitys == null)
            {
                return;
            }
            if (e.Button == MouseButtons.Middle)
            {
                // A middle-button double-click zooms to fit all figures.
                ShowAll();
            }
            else if (e.Button == MouseButtons.Left)
            {
                if (InputTool != null)
                {
                    BeginTextEdit(e);
                }
                // When a text edit has started, the base handler is skipped.
                if (ActiveEdit != null)
                {
                    return;
                }
            }
            base.OnMouseDoubleClick(e);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        private void BeginTextEdit(MouseEventArgs a)
        {
            // Text editing can start only on an already selected figure.
            if (Entitys == null || SelectedFigures.Count <= 0)
            {
                return;
            }
            RebuildGrips(restore: false);
            List<Figure> list = new List<Figure>();
            // A box 10 pixels on each side of the click, converted to world coordinates, is the
            // hit area.
            Pointf point = View.DeviceToWorld(new Point(a.X - 10, a.Y - 10));
            Pointf p = View.DeviceToWorld(new Point(a.X + 10, a.Y + 10));
            // First pass, counter mode 1: keeps the selected figures that the box hits.
            Crossings.CrossingCounter visitor = new Crossings.CrossingCounter(new Boundf(point, p), 1, false);
            for (int i = 0; i < SelectedFigures.Count; i++)
            {
                SelectedFigures[i].InvokeDraw(visitor);
                if (visitor.TakeResult())
                {
                    list.Add(SelectedFigures[i]);
                }
            }
            if (list.Count <= 0)
            {
                return;
            }
            // Second pass, mode 2: the first hit figure that reports a hit or exposes text ends
            // the search, and editing starts only if it exposed text.
            visitor = new Crossings.CrossingCounter(new Boundf(point, p), 2, false);
            int num = 0;
            while (num < list.Count)
            {
                list[num].InvokeDraw(visitor);
                if (visitor.TakeResult() || visitor.originalText != null)
                {
                    if (visitor.originalText != null)
                    {
                        ActiveEdit = new EditableText(list[num], visitor.originalText, visitor.editText);
                        // Bit 2 clears the selection, and the grips are cleared again so none are
                        // shown while editing.
                        CancelOperations(2u);
                        RebuildGrips(restore: false);
                        RedrawCanvas();
                    }
                    break;
                }
                num++;
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void OnMouseEnter(EventArgs e)
        {
            // Takes focus on hover so key events such as Escape and Delete arrive without a click.
            Focus();
            base.OnMouseEnter(e);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void SetCursorPosition(Point a)
        {
            Cursor.Position = PointToScreen(a);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal Point GetCursorLocation()
        {
            return PointToClient(Cursor.Position);
        }

		[Browsable(false)]
        internal MouseTool ActiveTool
        {
			[MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                // The old tool gets OnComplete after all operations are cancelled; null installs a
                // default MouseTool, while a new tool is bound to this control before OnEnter.
                ActiveJig = null;
                CancelOperations(31u);
                InputTool.OnComplete();
                if (value == null)
                {
                    InputTool = new MouseTool(this);
                }
                else
                {
                    value.host = this;
                    InputTool = value;
                    InputTool.OnEnter();
                }
                RedrawCanvas();
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void CollectGrips(Figure a)
        {
            List<Grip> list = new List<Grip>();
            // Grips are appended, not replaced, so callers remove a figure's old grips first; each
            // grip gets its owner so dragging and drawing can tie it to the figure.
            a.InvokeGetGrips(list);
            foreach (Grip item in list)
            {
                item.Owner = a;
                Grips.Add(item);
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void RebuildGrips(bool restore)
        {
            // With restore false this only clears the grips; with true it collects them again from
            // every selected figure.
            HotGrip = null;
            Grips.Clear();
            if (restore && SelectedFigures.Count != 0)
            {
                for (int i = 0; i < SelectedFigures.Count; i++)
                {
                    CollectGrips(SelectedFigures[i]);
                }
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void CancelOperations(uint a)
        {
            // The drag state and the jig are reset for any mask, even 0.
            SelectionState = new FigureDragger(this);
            if (ActiveJig != null)
            {
                ActiveJig = null;
            }
            // Mask bits: 1 grips, 2 selection, 4 commit the text edit, 8 clear background text, 16
            // stop the snap worker and marker; e.g. 31 clears all, 2 only the selection.
            if ((a & 1) > 0)
            {
                RebuildGrips(restore: false);
                HotGrip = null;
            }
            if ((a & 2) > 0)
            {
                ClearSelection(SelectedFigures, false);
            }
            if ((a & 4) > 0 && ActiveEdit != null)
            {
                ActiveEdit.Commit(this, false);
                ActiveEdit = null;
            }
            if ((a & 8) > 0)
            {
                SetBackgroundImage("");
            }
            if ((a & 0x10) > 0)
            {
                Overlay.Stop();
                Preview = null;
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void OnKeyDown(KeyEventArgs e)
        {
            // Escape lets the tool abort, then the ActiveTool setter cancels everything and
            // installs the default tool; the base handler is skipped.
            if (e.KeyData == Keys.Escape)
            {
                if (InputTool != null)
                {
                    InputTool.OnAbort();
                }
                ActiveTool = null;
                return;
            }
            if (ActiveEdit != null && e.Control)
            {
                // With a text edit active, Ctrl+C, V and X go to it as codes 1, 2 and 3; only
                // paste and cut change the text, so copy does not redraw.
                if (e.KeyCode == Keys.C)
                {
                    ActiveEdit.HandleShortcut(1);
                    return;
                }
                if (e.KeyCode == Keys.V)
                {
                    ActiveEdit.HandleShortcut(2);
                    RedrawCanvas();
                    return;
                }
                if (e.KeyCode == Keys.X)
                {
                    ActiveEdit.HandleShortcut(3);
                    RedrawCanvas();
                    return;
                }
            }
            // Delete removes the selection as one undo step, then a full cancel clears grips and
            // the now-empty selection.
            if (e.KeyData == Keys.Delete && ActiveEdit == null)
            {
                DeleteFigures(SelectedFigures);
                ActiveJig = null;
                CancelOperations(31u);
                RedrawCanvas();
            }
            base.OnKeyDown(e);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        public void ShowAll(float expand = 0f)
        {
            // With nothing to measure the view stays as it is and is only redrawn.
            Boundf boundf = GetFiguresBounds();
            if (boundf.IsEmpty)
            {
                RedrawCanvas();
                return;
            }
            // The box grows by expand times its own width and height, e.g. 0.1 on a 200×100 box
            // passes 20 and 10 to Expand.
            boundf = boundf.Expand(boundf.Width * expand, boundf.Height * expand);
            ShowBound(boundf);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        public void ShowBound(Boundf box)
        {
            // A box with no size cannot set a zoom, so the view is only redrawn.
            if (box.IsEmpty || (box.Width == 0f && box.Height == 0f))
            {
                RedrawCanvas();
                return;
            }
            Pointf a = View.DeviceToWorld(new Point(0, 0));
            Pointf b = View.DeviceToWorld(new Point(Width, Height));
            Vectorf vectorf = b - a;
            // Ratios of the visible world span to the box size; the Y difference is negated so the
            // ratio is positive when world Y runs opposite to device Y.
            float num = vectorf.X / (float)box.Width;
            float num2 = (0f - vectorf.Y) / (float)box.Height;
            // Unlike the mouse wheel, this clamps the zoom factor itself to 0.002 to 20 instead of
            // limiting the resulting scale.
            if (num < 0.002f)
            {
                num = 0.002f;
            }
            if (num > 20f)
            {
                num = 20f;
            }
            if (num2 < 0.002f)
            {
                num2 = 0.002f;
            }
            if (num2 > 20f)
            {
                num2 = 20f;
            }
            // The smaller ratio lets the box fit both ways, e.g. ratios 2 and 6 give a zoom of 2.
            float num3 = Math.Min(num, num2);
            View.Transform = View.Transform * MatrixF.Scale(num3, num3);
            Point point = View.WorldToDevice(box.CorePoint);
            Point point2 = new Point(Width / 2, Height / 2);
            // After zooming, the view is shifted so the box center lands at the client center.
            View.Transform = View.Transform * MatrixF.Translation(point2.X - point.X, point2.Y - point.Y);
            RedrawCanvas();
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            // The input-method context saved in Forming_Load is associated with the window again
            // when message 641 arrives with wParam 1.
            if (m.Msg == 641 && m.WParam.ToInt32() == 1)
            {
                MathUtil.ImmAssociateContext(Handle, imeContext);
            }
            // Character messages go to the active text edit, and the canvas is redrawn when it
            // consumes one.
            if (ActiveEdit != null && ActiveEdit.ProcessCharMessage(ref m, ModifierKeys))
            {
                RedrawCanvas();
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void SetBackgroundImage(string a)
        {
            // The old bitmap is disposed first; a null or empty string leaves no background text.
            if (backgroundImage != null)
            {
                backgroundImage.Dispose();
            }
            backgroundImage = (string.IsNullOrEmpty(a) ? null : MathUtil.CreateTextBitmap(a));
        }

        public Editor Editor
        {
			[MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Each access creates a new wrapper around this control.
                return new Editor(this);
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        public void AddCommand(string name, ParameterizedThreadStart t)
        {
            // Names are normalized, so "  Delete " and "delete" are the same key; an empty name or
            // a null handler is ignored, and an existing name is replaced.
            name = name.ToLower().Trim();
            if (!string.IsNullOrEmpty(name) && t != null)
            {
                if (commands.ContainsKey(name))
                {
                    commands[name] = t;
                    return;
                }
                commands.Add(name, t);
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        public void Command(string name)
        {
            Focus();
            // The selection is copied before CancelOperations(31) clears it.
            SelectionSnapshot = SelectedFigures.ToArray();
            CancelOperations(31u);
            if (Entitys == null)
            {
                return;
            }
            if (commandThread != null)
            {
                // Only one command runs at a time; the previous thread is aborted.
                commandThread.Abort();
                commandThread = null;
            }
            name = name.ToLower().Trim();
            // An unknown name does nothing beyond the cancel above.
            if (commands.ContainsKey(name))
            {
                commandThread = new Thread(commands[name]);
                // The handler receives an Editor wrapper as its thread argument.
                commandThread.Start(Editor);
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal static List<Figure> FindFigures(Forming forming, Boundf bound, bool isWindow, Func<Figure, bool> filter)
        {
            // Always returns every match, using the bound test.
            return forming.FindFiguresInBound(isWindow, false, bound, true, filter);
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void DrawFigures(GraphicsRenderer a)
        {
            for (int i = 0; i < Entitys.Count; i++)
            {
                Figure figure = Entitys[i];
                // Ownership is set on every draw, so figures added by other paths also point at
                // this control.
                figure.ownerDocument = this;
                // Figures with either of the two low flag bits set are not drawn; bit 1 marks a
                // figure being dragged.
                if ((figure.flags & 3) <= 0)
                {
                    // Render mode 1 for figures with bit 4, which SetSelected uses for selection,
                    // else 2 for bit 8, else 0; the mode is reset to 0 afterwards.
                    a.RenderMode = (((figure.flags & 4) > 0) ? 1 : (((figure.flags & 8) > 0) ? 2 : 0));
                    a.SetColor(figure.Color);
                    figure.InvokeDraw(a);
                }
            }
            a.RenderMode = 0;
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal static void SetSelected(IList<Figure> s, bool selected)
        {
            if (s.Count == 0)
            {
                return;
            }
            for (int i = 0; i < s.Count; i++)
            {
                bool isSelect = s[i].IsSelect;
                if (selected)
                {
                    s[i].flags |= 4;
                }
                else
                {
                    // 251 is every bit but 4 in the low byte, so this clears only the selection
                    // bit.
                    s[i].flags &= 251;
                }
                // The change event fires only when IsSelect actually changed, so setting an
                // already selected figure raises nothing.
                if (isSelect != s[i].IsSelect)
                {
                    s[i].RaiseSelectStateChange();
                }
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal static void ClearSelection(List<Figure> s, bool selected)
        {
            SetSelected((IList<Figure>)s, selected);
            s.Clear();
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal Boundf GetFiguresBounds()
        {
            // With no figures the bounds are Boundf.Infinity.
            if (Entitys == null || Entitys.Count == 0)
            {
                return Boundf.Infinity();
            }
            // Bounds are found by drawing into a BoundsMonitor, so they match what painting shows,
            // including StartDraw and EndDraw output.
            BoundsMonitoring.BoundsMonitor boundsMonitor = new BoundsMonitoring.BoundsMonitor();
            for (int i = 0; i < Entitys.Count; i++)
            {
                Figure figure = Entitys[i];
                if ((figure.flags & 3) <= 0)
                {
                    figure.InvokeDraw(boundsMonitor);
                }
            }
            if (StartDraw != null)
            {
                StartDraw(Entitys, boundsMonitor);
            }
            if (EndDraw != null)
            {
                EndDraw(Entitys, boundsMonitor);
            }
            return boundsMonitor.bounds;
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal List<Figure> PickFigures(bool isWindow, bool onlyOne, Boundf bound, bool useBoundTest)
        {
            List<Figure> list = new List<Figure>();
            if (Entitys == null || Entitys.Count == 0)
            {
                return list;
            }
            // Mode 0 for a window selection, 1 otherwise.
            Crossings.CrossingCounter counter = new Crossings.CrossingCounter(bound, isWindow ? 0 : 1, useBoundTest);
            // Scans from last to first, so the figure drawn on top is found first; with onlyOne
            // the first hit ends the search.
            for (int num = Entitys.Count - 1; num >= 0; num--)
            {
                Figure figure = Entitys[num];
                if ((figure.flags & 3) == 0)
                {
                    figure.InvokeDraw(counter);
                    if (counter.TakeResult())
                    {
                        list.Add(figure);
                        if (onlyOne)
                        {
                            return list;
                        }
                    }
                }
            }
            return list;
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal List<Figure> FindFiguresInBound(bool isWindow, bool onlyOne, Boundf bound, bool useBoundTest, Func<Figure, bool> filter)
        {
            List<Figure> result = new List<Figure>();
            if (Entitys.Count == 0)
            {
                return result;
            }
            Crossings.CrossingCounter counter = new Crossings.CrossingCounter(bound, isWindow ? 0 : 1, useBoundTest);
            for (int num = Entitys.Count - 1; num >= 0; num--)
            {
                Figure figure = Entitys[num];
                // Figures rejected by the filter are never drawn into the counter.
                if (filter != null && !filter(figure))
                {
                    continue;
                }
                if ((figure.flags & 3) == 0)
                {
                    figure.InvokeDraw(counter);
                    if (counter.TakeResult())
                    {
                        result.Add(figure);
                        if (onlyOne)
                        {
                            break;
                        }
                    }
                }
            }
            return result;
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        internal void DeleteFigures(IList<Figure> es)
        {
            if (es.Count != 0)
            {
                // The figures are deselected before any handler sees them.
                SetSelected(es, selected: false);
                if (soonDeleteEntity != null)
                {
                    soonDeleteEntity(es);
                }
                // Checked again because a SoonDeleteEntity handler can empty the list, which
                // cancels the deletion and records no undo step.
                if (es.Count != 0)
                {
                    for (int i = 0; i < es.Count; i++)
                    {
                        Entitys.Remove(es[i]);
                    }
                    // The undo step holds AddFigureActions, so Undo puts the figures back in the
                    // collection.
                    PushActions(es, f => new AddFigureAction(f));
                    if (finishDeleteEntity != null)
                    {
                        finishDeleteEntity(es);
                    }
                }
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        private static void DeleteCommand(object a)
        {
            // Runs on the command thread with the Editor passed by Command.
            Editor editor = (Editor)a;
            Figure[] selectionSet = editor.SelectionSet;
            if (selectionSet.Length > 0)
            {
                editor.Remove(selectionSet);
                editor.Draw();
            }
            else
            {
                // With nothing selected the user is asked to pick figures; any status other than
                // OK ends the command without deleting.
                EntitysResult entitysResult = editor.SelectEntitys("选择对象", null);
                if (entitysResult.Status == ResultStatus.OK)
                {
                    editor.Remove(entitysResult.Value);
                    editor.Draw();
                }
            }
        }

		[MethodImpl(MethodImplOptions.NoInlining)]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            // The view's resources are released, the snap worker stopped and a running command
            // thread aborted after the designer components.
            if (View != null)
            {
                View.ReleaseResources();
                View = null;
            }
            if (Overlay != null)
            {
                Overlay.Stop();
                Overlay = null;
            }
            if (commandThread != null)
            {
                commandThread.Abort();
                commandThread = null;
            }
            base.Dispose(disposing);
        }

		/// <summary>
		/// Only sets scaling and the name and subscribes Forming_Load.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
        private void InitializeComponent()
        {
            SuspendLayout();
            base.AutoScaleDimensions = new SizeF(6f, 12f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.Name = "Forming";
            Load += Forming_Load;
            ResumeLayout(false);
        }
    }

}
