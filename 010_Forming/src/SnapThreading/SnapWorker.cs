/*
 * Runs the snap search on a background thread so mouse moves do not wait for it. Restart stores
 * the cursor, aborts any running search and starts a fresh thread. FindSnap picks figures in a box
 * GripSize pixels each way around the cursor and draws them into a SnapMonitor until one gives a
 * direct hit. It then resolves the rest and hands the result to ApplySnap on the UI thread through
 * form.Invoke. ApplySnap sets the result as the form's Preview and redraws; an empty pick posts
 * null.
 */
namespace SnapThreading
{
    using System.Collections.Generic;
    using System.Windows.Forms;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Drawing.Text;
    using System.Threading;

    class SnapWorker
    {
        private delegate void SnapCallback(PointMarkers.SnapMarker pt);
        Forming.Forming form;
        Thread searchThread;
        Point cursor;

        internal SnapWorker(Forming.Forming form)
        {
            this.form = form;
            searchThread = new Thread(new ThreadStart(FindSnap));
            searchThread.IsBackground = true;
        }

        /// <summary>清除</summary>
        internal void Stop()
        {
            if (searchThread.IsAlive) searchThread.Abort();
        }

        /// <summary>鼠标移动时的匹配</summary>
        /// <param name="pt">光标点</param>
        internal void Restart(Point pt)
        {
            // Written before the new thread starts; FindSnap on that thread then reads it.
            cursor = pt;
            if (searchThread.IsAlive) searchThread.Abort();
            searchThread = new Thread(new ThreadStart(FindSnap));
            searchThread.IsBackground = true;
            searchThread.Start();
        }

        void FindSnap()
        {
            SnapCallback del = ApplySnap;
            // With GripSize 5 and the cursor at (200,150), the box spans device (195,145) to
            // (205,155), converted to world corners.
            Forming.Pointf p1 = form.View.DeviceToWorld(new Point(cursor.X - form.GripSize, cursor.Y - form.GripSize));
            Forming.Pointf p2 = form.View.DeviceToWorld(new Point(cursor.X + form.GripSize, cursor.Y + form.GripSize));
            System.Collections.Generic.List<Forming.Figure> camtr = form.PickFigures(false, false, new Forming.Boundf(p1, p2), true);
            // 得到当前箭头指向的控件内包含的对象
            if (camtr.Count == 0)
            {
                form.Invoke(del, new object[] { null });
                return;
            }

            SnapMonitoring.SnapMonitor pAdj = new SnapMonitoring.SnapMonitor(form, new Forming.Boundf(p1, p2), cursor);
            for (int k = 0; k < camtr.Count; k++)
            {
                camtr[k].InvokeDraw(pAdj);
                // A direct hit ends drawing early, and ResolveSnap then leaves that result
                // unchanged.
                if (pAdj.snapResult != null) break;
            }
            pAdj.ResolveSnap();
            form.Invoke(del, new object[] { pAdj.snapResult });
        }

        void ApplySnap(PointMarkers.SnapMarker pt)
        {
            form.Preview = pt;
            form.RedrawCanvas();
        }
    }
}
