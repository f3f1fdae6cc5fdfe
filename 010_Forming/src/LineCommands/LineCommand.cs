/*
 * Registers an interactive "Line" command that collects points through the Editor and adds one
 * straight-line figure per consecutive pair of points, until a point prompt returns anything but
 * OK.
 */
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using Forming;

namespace LineCommands
{
    #region Help Function
    /// <summary>直线绘制命令</summary>
    internal static class LineCommand
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Register(Forming.Forming form)
        {
            form.AddCommand("Line", CreateLine);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static void CreateLine(object data)
        {
            Editor ed = (Editor)data;
            PointResult r = ed.GetPoint("指定起点");
            if (r.Status != ResultStatus.OK)
                return;
            Pointf pt1 = r.Value;
            // The jig's Anchor is moved to each new point, so the rubber band always starts at the
            // last pick.
            RubberLineJig jig = new RubberLineJig(pt1);
            for (; ; )
            {
                r = ed.GetPoint("指定下一点", jig);
                if (r.Status != ResultStatus.OK)
                    return;
                Pointf pt2 = r.Value;
                // A pick within 10 world units of the previous point adds no line but still
                // becomes the new start point.
                if ((pt2 - pt1).Length() > 10)
                {
                    ed.Add(new fLine(pt1, pt2));
                    ed.Draw();
                }
                pt1 = pt2;
                jig.Anchor = pt2;
            }
        }
    }
    #endregion
}
