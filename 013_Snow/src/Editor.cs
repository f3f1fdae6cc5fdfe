/*
 * Exposes prompting and document operations to command code that runs on its own thread. Each
 * prompt (point, string, entity pick) creates a result object tied to the shared Event, installs a
 * matching tool through SetTool, and blocks on Event.WaitOne until that event is set.
 * PromptResult.Stop is the method that sets it. The prompt then returns the filled result. Every
 * other operation (message boxes, dialogs, adding, removing, finding and selecting entities, undo
 * records) passes a static SnowDraw helper with Doc as its first argument to Doc.Invoke and casts
 * back the object returned. All calls rely on the Doc and Event set in the constructor.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Drawing;
using System.Windows.Forms;

using Grand;
using System.Linq;

namespace Snow
{
    /// <summary>
    /// 命令修改器，是提供提示或输入的接口
    /// </summary>
    public class Editor
    {
        #region 变量
        internal SnowDraw Doc;
        /// <summary>
        /// Every prompt this Editor issues shares this event. An AutoResetEvent lets one waiter
        /// through per Set and then resets itself, so the next prompt blocks again until it is
        /// signalled anew.
        /// </summary>
        internal AutoResetEvent Event;
        #endregion
        public PromptPointResult GetPoint(string message)
        {
            // The result keeps a reference to Event so that its Stop can release the WaitOne
            // below.
            PromptPointResult r = new PromptPointResult(Event);

            // Casting null to DrawJig selects the jig constructor overload. A bare null would be
            // ambiguous, because the Point3d? overload also accepts it.
            SetTool(new Result_GetPoint(r, message, (DrawJig)null));

            // Blocks the caller until Event is set, and only then is r complete.
            Event.WaitOne();
            return r;
        }
        public PromptPointResult GetPoint(string message, Point3d pt)
        {
            PromptPointResult r = new PromptPointResult(Event);

            // The cast to Point3d? picks the constructor overload that takes a base point.
            SetTool(new Result_GetPoint(r, message, (Point3d?)pt));

            Event.WaitOne();
            return r;
        }
        public PromptPointResult GetPoint(string message, DrawJig jig)
        {
            PromptPointResult r = new PromptPointResult(Event);

            SetTool(new Result_GetPoint(r, message, jig));

            Event.WaitOne();
            return r;
        }
        /// <summary>
        /// These static helpers only wrap MessageBox.Show and ShowDialog so that the public MsgBox
        /// and ShowDialog methods can pass them to Doc.Invoke as delegates.
        /// </summary>
        static DialogResult MsgBox1(string text)
        {
            return MessageBox.Show(text);
        }
        static DialogResult MsgBox2(string text, string caption)
        {
            return MessageBox.Show(text, caption);
        }
        static DialogResult MsgBox3(string text, string caption, MessageBoxButtons buttons)
        {
            return MessageBox.Show(text, caption, buttons);
        }
        static DialogResult _ShowDialog(Form f)
        {
            return f.ShowDialog();
        }
        public DialogResult MsgBox(string text)
        {
            // Casting the method group to a Func gives Invoke a concrete delegate type. The object
            // Invoke returns is unboxed to DialogResult.
            return (DialogResult)Doc.Invoke((Func<string, DialogResult>)MsgBox1, text);
        }
        public DialogResult MsgBox(string text, string caption)
        {
            return (DialogResult)Doc.Invoke((Func<string, string, DialogResult>)MsgBox2, text, caption);
        }
        public DialogResult MsgBox(string text, string caption, MessageBoxButtons buttons)
        {
            return (DialogResult)Doc.Invoke((Func<string, string, MessageBoxButtons, DialogResult>)MsgBox3, text, caption, buttons);
        }
        public DialogResult ShowDialog(Form f)
        {
            return (DialogResult)Doc.Invoke((Func<Form, DialogResult>)_ShowDialog, f);
        }
        public Entity[] GetSelectionSet()
        {
            // ToArray always yields an array, so only an empty selection leads to the null return.
            // Callers get null rather than an empty array.
            Entity[] a = Doc.SeleEntityS.ToArray();
            if (a == null || a.Length == 0) return null;
            return a;
        }
        public Entity[] GetLastSelectionSet()
        {
            // Unlike GetSelectionSet, this returns the field as is, without copying it and without
            // turning an empty result into null.
            return Doc.SeleEntitySFast;
        }
        public void Remove(IList<Entity> es)
        {
            Doc.Invoke((Action<SnowDraw, IList<Entity>>)SnowDraw._Removes, Doc, es);
        }
        public void Remove(Entity e)
        {
            Doc.Invoke((Action<SnowDraw, Entity>)SnowDraw._Remove, Doc, e);
        }
        [Obsolete]
        public PromptPointResult GetPoint(string message, Action<SnowDraw, Point3d> f, Point3d pt)
        {
            PromptPointResult r = new PromptPointResult(Event);

            SetTool(new Result_GetPoint(r, message, pt, f));

            Event.WaitOne();
            return r;
        }
        [Obsolete]
        public PromptPointResult GetPoint(string message, Entity e, Action<Entity, Point3d> f)
        {
            PromptPointResult r = new PromptPointResult(Event);

            SetTool(new Result_GetPoint(r, message, e, f));

            Event.WaitOne();
            return r;
        }
        [Obsolete]
        public void SelectEntitysInEvent(string t, Action<Entity, Bound3d> ent, Func<Entity, bool> filter)
        {
            ClearSeleEntityS();
            SetTool(new Result_SelectEntitysInEvent(Event, t, ent, filter));
            Event.WaitOne();
        }
        public PromptEntitySResult SelectEntityS(string message, Func<Entity, bool> f = null)
        {
            // The current selection is cleared and redrawn before the tool is installed.
            // SelectEntity, PickEntityS and SelectEntitysInEvent do the same.
            ClearSeleEntityS();
            PromptEntitySResult r = new PromptEntitySResult(Event);

            SetTool(new Result_SelectEntityS(r, message, f));

            Event.WaitOne();
            return r;
        }
        public PromptEntityResult SelectEntity(string message, Func<Entity, bool> f)
        {
            ClearSeleEntityS();
            PromptEntityResult r = new PromptEntityResult(Event);

            SetTool(new Result_SelectEntity(r, message, f));

            Event.WaitOne();
            return r;
        }
        public PromptEntitySResult PickEntityS(string message, Func<Entity, bool> f)
        {
            ClearSeleEntityS();
            PromptEntitySResult r = new PromptEntitySResult(Event);

            SetTool(new Result_PickupEntityS(r, message, f));

            Event.WaitOne();
            return r;
        }

        public List<Entity> FindEntityAll(Func<Entity, bool> filter)
        {
            // Maps the client-area corners (0,0) and (Width,Height) to world points, so the search
            // covers the area currently visible.
            Point3d spt = Doc.GetPoint(new Point(0, 0));
            Point3d ept = Doc.GetPoint(new Point(Doc.Width, Doc.Height));
            return FindEntityAll(spt, ept, false, filter);
        }
        public List<Entity> FindEntityAll(Point3d spt, Point3d ept, bool isL = false, Func<Entity, bool> filter = null)
        {
            // isL goes to SnowDraw._FindEntityAll unchanged, and a null filter is passed on as
            // null.
            return (List<Entity>)Doc.Invoke((Func<SnowDraw, Point3d, Point3d, bool, Func<Entity, bool>, List<Entity>>)SnowDraw._FindEntityAll, Doc, spt, ept, isL, filter);
        }

        [Obsolete]
        public List<Entity> FindEntityAll(Point pt, Func<Entity, bool> filter)
        {
            // Builds a square reaching mMouseSize2 pixels to each side of pt. For pt (100,50) and
            // mMouseSize2 5 it spans (95,45) to (105,55) before conversion to world points.
            Point spt = new Point(pt.X - Doc.mMouseSize2, pt.Y - Doc.mMouseSize2);
            Point ept = new Point(pt.X + Doc.mMouseSize2, pt.Y + Doc.mMouseSize2);
            Point3d p1 = GetPoint(spt);
            Point3d p2 = GetPoint(ept);
            return (List<Entity>)Doc.Invoke((Func<SnowDraw, Point3d, Point3d, bool, Func<Entity, bool>, List<Entity>>)SnowDraw._FindEntityAll, Doc, p1, p2, false, filter);
        }
        [Obsolete]
        public Point3d GetPoint(Point pt)
        {
            return Doc.GetPoint(pt);
        }
        public Entity[] PresentSele()
        {
            return (Entity[])Doc.Invoke((Func<SnowDraw, Entity[]>)SnowDraw._PresentSele, Doc);
        }
        public void AddSelection(IList<Entity> es)
        {
            Doc.Invoke((Action<SnowDraw, IList<Entity>>)SnowDraw._AddSelection, Doc, es);
        }
        public PromptInputString InputString(string message)
        {
            PromptInputString r = new PromptInputString(Event);

            SetTool(new Result_InputString(r, message));

            Event.WaitOne();
            return r;
        }

        public List<Object> PickName(Entity e, Point3d pf)
        {
            return (List<Object>)Doc.Invoke((Func<SnowDraw, Entity, Point3d, List<Object>>)SnowDraw.PickNameW, Doc, e, pf);
        }
        public List<Object> PickName(Point3d pf, Action<Geometry> filter)
        {
            return (List<Object>)Doc.Invoke((Func<SnowDraw, Point3d, Action<Geometry>, List<Object>>)SnowDraw.PickNameWW, Doc, pf, filter);
        }

        public int[] PickName(IList<PolyPoint> ps, bool close, Point3d pf)
        {
            // Draws one edge: an arc using the start point's C when C is nonzero, otherwise a
            // straight line.
            Action<Geometry, PolyPoint, PolyPoint> drawline = (g, sp, ep) =>
            {
                if (sp.C != 0)
                {
                    g.DrawArc(sp.To2d(), ep.To2d(), sp.C, 1);
                }
                else g.DrawLine(sp.To2d(), ep.To2d());
            };
            // Tags each edge with a name before drawing it, and edge i runs from ps[i] to ps[i+1].
            // A closed outline adds the edge from the last point back to the first under the name
            // Count-1. For three closed points the names are 0 (p0-p1), 1 (p1-p2) and 2 (p2-p0).
            Action<Geometry> f = delegate(Geometry g)
            {
                for (int i = 0; i < ps.Count - 1; i++)
                {
                    g.StartName(i);
                    drawline(g, ps[i], ps[i + 1]);
                }
                if (close)
                {
                    g.StartName(ps.Count - 1);
                    drawline(g, ps[ps.Count - 1], ps[0]);
                }
                g.EndName();
            };
            // Collects the names hit near pf. No hit (null or empty) returns null; otherwise the
            // boxed names are unboxed to int edge indexes.
            var ns = PickName(pf, f);
            if (ns == null || ns.Count == 0) return null;
            return ns.Select(p => (int)p).ToArray();
        }

        [Obsolete]
        public Point3d FindPoint()
        {
            return (Point3d)Doc.Invoke((Func<SnowDraw, Point3d>)SnowDraw._FindPoint, Doc);
        }
        [Obsolete]
        public void SetBeginPoint(CatchPoint pt)
        {
            Doc.Invoke((Action<SnowDraw, CatchPoint>)SnowDraw._SetBeginPoint, Doc, pt);
        }
        [Obsolete]
        public void Created(Entity e)
        {
            Doc.Invoke((Action<SnowDraw, Entity>)SnowDraw._Created, Doc, e);
        }
        public void AddEntity(Entity e, bool draw = true)
        {
            // draw defaults to true and is passed through to _AddEntity.
            Doc.Invoke((Action<SnowDraw, Entity, bool>)SnowDraw._AddEntity, Doc, e, draw);
        }
        public void AddEntitys(IList<Entity> es)
        {
            Doc.Invoke((Action<SnowDraw, IList<Entity>>)SnowDraw._AddEntitys, Doc, es);
        }
        /// <summary>
        /// Lets command code run any two-argument action through Doc.Invoke.
        /// </summary>
        public void Invoke<T1, T2>(Action<T1, T2> method, T1 v1, T2 v2)
        {
            Doc.Invoke(method, v1, v2);
        }

        [Obsolete]
        public void Draw()
        {
            Doc.Invoke((Action<SnowDraw>)SnowDraw._Draw, Doc);
        }
        public void ShowAll()
        {
            Doc.Invoke((Action<SnowDraw>)SnowDraw._ShowAll, Doc);
        }
        [Obsolete]
        public void Commit()
        {
            Doc.Invoke((Action<SnowDraw>)SnowDraw._Commit, Doc);
        }
        /// <summary>
        /// 如果是C#线程改变文档数据，那么这些数据将不能Undo/Redo;
        ///  线程不同步所以此函数最好造型好线程快点
        /// </summary>
        public void StartRecord()
        {
            Doc.Invoke((Action<SnowDraw>)SnowDraw._StartRecord, Doc);
        }
        public void EndRecord()
        {
            // ExtendEntity calls StartRecord and EndRecord around each Compute, so each group of
            // changes sits between the two calls.
            Doc.Invoke((Action<SnowDraw>)SnowDraw._EndRecord, Doc);
        }
        public void AddRecord(Revoke r)
        {
            Doc.Invoke((Action<SnowDraw, Revoke>)SnowDraw._AddRecord, Doc, r);
        }
        [Obsolete]
        public void ClearSeleEntityS()
        {
            // Each clear is followed by a redraw through Draw, which is a second, separate
            // Doc.Invoke call.
            Doc.Invoke((Action<SnowDraw>)SnowDraw._ClearSeleEntityS, Doc);
            Draw();
        }
        [Obsolete]
        public void RemoveSeleEntityS(Entity e)
        {
            Doc.Invoke((Action<SnowDraw, Entity>)SnowDraw._RemoveSeleEntityS, Doc, e);
            Draw();
        }
        public void ForEach(Action<Entity> F)
        {
            Doc.Invoke((Action<SnowDraw, Action<Entity>>)SnowDraw._ForEach, Doc, F);
        }
        public void PrintingEntity(Graphics g, List<Entity> es, Point2d minPt, Point2d maxPt, Rectangle size, bool zoom, int ColorMode, float LineW = 1f, float textLineW = 1f)
        {
            // Calls Doc directly instead of going through Invoke, so this runs on the caller's
            // thread with the Graphics it supplies.
            Doc.PrintingEntity(g, es, minPt, maxPt, size, zoom, ColorMode, LineW, textLineW);
        }
        internal PromptResult ReceiveInput(Point3d pt, double h)
        {
            // Opens an EditTextBox at pt with height h through Doc.Invoke. Like the prompts, it
            // then blocks until Event is set before returning r.
            PromptResult r = new PromptResult(Event);

            EditTextBox tb = new EditTextBox(r, pt, h);
            Doc.Invoke((Action<SnowDraw, EditTextBox>)SnowDraw._ReceiveInput, Doc, tb);

            Event.WaitOne();
            return r;
        }
        internal void SetTool(ToolBase t)
        {
            // Packs Doc and the tool into the argument array that Invoke passes to
            // SnowDraw._SetTool.
            object[] objs = new object[2] { Doc, t };
            Doc.Invoke((Action<SnowDraw, ToolBase>)SnowDraw._SetTool, objs);
        }

        #region 构造函数
        internal Editor(SnowDraw d)
        {
            Doc = d;
            // Starts unsignalled, so the first WaitOne blocks until a result is stopped.
            Event = new AutoResetEvent(false);
        }
        #endregion
    }
}
