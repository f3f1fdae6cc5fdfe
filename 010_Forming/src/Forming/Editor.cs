/*
 * Gives outside code a blocking API over the Forming host, and every call goes through
 * host.Invoke. The prompt methods build a result around resultSignal, install a mouse tool, then
 * wait on that event until it is set. The tools fill in the result and call its SignalCompletion
 * from OnComplete, and all the prompts share this one AutoResetEvent.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Drawing;
using MouseTools;
using PointPrompts;
using EntityPrompts;
using Editing;
using SnapMonitoring;

namespace Forming
{
    public class Editor
    {
        /// <summary>
        /// 获取点开始的目标
        /// </summary>
        public Pointf FindPoint(Pointf pt, Boundf box, Func<Figure, bool> exclude)
        {
            // The lambda's own parameters are not used; it reads pt, box and exclude from the
            // enclosing call. If no figure lies in the box, or none yields a snap, the input point
            // is returned unchanged.
            return (Pointf)host.Invoke(new Func<Forming, Pointf, Boundf, Func<Figure, bool>, Pointf>((dc, point, bound, filter) =>
            {
                Point p = host.View.WorldToDevice(pt);
                List<Figure> ff = host.FindFiguresInBound(false, false, box, true, exclude);
                if (ff.Count == 0)
                {
                    return pt;
                }
                // Each figure draws into the SnapMonitor in turn, and the loop stops at the first
                // figure that sets snapResult; ResolveSnap then settles the final snap.
                var t = new SnapMonitor(host, box, p);
                for (int i = 0; i < ff.Count; i++)
                {
                    ff[i].InvokeDraw(t);
                    if (t.snapResult != null)
                        break;
                }
                t.ResolveSnap();
                if (t.snapResult == null)
                {
                    return pt;
                }
                return t.snapResult.Location;
            }), host, pt, box, exclude);
        }

        public List<Figure> FindEntityAll(Boundf box, bool isL, Func<Figure, bool> filter)
        {
            return (List<Figure>)host.Invoke(new Func<Forming, Boundf, bool, Func<Figure, bool>, List<Figure>>((fm, b, l, fn) => { return Forming.FindFigures(fm, b, l, fn); }), host, box, isL, filter);
        }

        public Figure[] SelectionSet
        {
            get
            {
                return host.SelectionSnapshot;
            }
        }

        public EntityResult SelectEntity(string prompt, Func<Figure, bool> func = null)
        {
            // The result is tied to resultSignal before the tool is set, and WaitOne blocks this
            // thread until the event is set, after which the result holds the status and any
            // picked figure.
            EntityResult result = new EntityResult(resultSignal);
            SetTool(new EntityPromptTool(result, prompt, func));
            resultSignal.WaitOne();
            return result;
        }

        public EntitysResult SelectEntitys(string prompt, Func<Figure, bool> func = null)
        {
            EntitysResult result = new EntitysResult(resultSignal);
            SetTool(new SelectionTool(result, prompt, func));
            resultSignal.WaitOne();
            return result;
        }

        public void Draw()
        {
            host.Invoke(new Action<Forming>(a => { a.RedrawCanvas(); }), host);
        }

        public void Add(Figure e)
        {
            host.Invoke(new Action<Forming, Figure>((fm, fe) => { fm.AddFigure(fe); }), host, e);
        }

        public void AddRange(IList<Figure> es)
        {
            host.Invoke(new Action<Forming, IList<Figure>>((fm, ff) => { fm.AddFigures(ff); }), host, es);
        }

        public void Remove(Figure e)
        {
            // A single figure is wrapped in an array, so both Remove overloads go through
            // DeleteFigures.
            host.Invoke(new Action<Forming, IList<Figure>>((fm, ff) => { fm.DeleteFigures(ff); }), host, new Figure[] { e });
        }

        public void Remove(IList<Figure> es)
        {
            host.Invoke(new Action<Forming, IList<Figure>>((fm, ff) => { fm.DeleteFigures(ff); }), host, es);
        }

        public void ForEach(Func<Figure, bool> fn)
        {
            host.Invoke(new Action<Forming, Func<Figure, bool>>((fm, ff) => { fm.ForEach(ff); }), host, fn);
        }

        internal Forming host;
        /// <summary>
        /// Auto-reset: each Set releases one waiting WaitOne and the event goes back to
        /// unsignalled, so the next prompt waits again.
        /// </summary>
        internal AutoResetEvent resultSignal = new AutoResetEvent(false);

        internal Editor(Forming d)
        {
            host = d;
        }

        public PointResult GetPoint(string message, Pointf? pt = null)
        {
            PointResult result = new PointResult(resultSignal);
            SetTool(new PointPromptTool(result, message, pt));
            resultSignal.WaitOne();
            return result;
        }

        /// <summary>
        /// Works like the overload above but takes a caller-supplied jig for the preview instead of
        /// a rubber line from a start point.
        /// </summary>
        public PointResult GetPoint(string message, DrawJig jig)
        {
            PointResult result = new PointResult(resultSignal);
            SetTool(new PointPromptTool(result, message, jig));
            resultSignal.WaitOne();
            return result;
        }

        #region Invoke()

        /// <summary>
        /// Assigns ActiveTool through host.Invoke, as the other calls do.
        /// </summary>
        void SetTool(MouseTool tool)
        {
            host.Invoke(new Action<Forming, MouseTool>((fm, t) => { fm.ActiveTool = t; }), host, tool);
        }
        #endregion
    }
}
