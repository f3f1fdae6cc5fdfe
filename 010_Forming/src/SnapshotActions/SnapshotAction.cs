/*
 * Undo action that restores a figure's saved state. The constructor serializes the figure into
 * bytes. Apply first captures the current state as a new SnapshotAction, then reads the saved
 * bytes back, so the returned action restores the state just replaced.
 */
using Forming;
using System.Linq;
using System.Windows.Forms;
using UndoActions;

namespace SnapshotActions
{
    /// <summary>
    /// 修改
    /// </summary>
    class SnapshotAction : UndoableAction
    {
        Figure figure;
        byte[] data;

        internal SnapshotAction(Figure target)
        {
            figure = target;
            using (FStream o = new FStream())
            {
                target.InvokeWriteFile(o);
                data = o.ToArray();
            }
        }

        internal override UndoableAction Apply(Forming.Forming form)
        {
            // Must come before the read, or the inverse would capture the restored state.
            var rf = new SnapshotAction(figure);
            using (FStream o = new FStream(data))
                figure.InvokeReadFile(o);
            return rf;
        }
    }
}
