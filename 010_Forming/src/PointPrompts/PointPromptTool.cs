/*
 * Asks a waiting caller for one point. On entry it shows the prompt and installs a jig, if it has
 * one, for the preview. A left click stores the point in the PointResult and in host.PendingPoint,
 * and a right click or an abort cancels.
 */
using System.Windows.Forms;
using Forming;
using MouseTools;

namespace PointPrompts
{
    class PointPromptTool : MouseTool
    {
        string prompt = "";
        PointResult result;
        DrawJig jig;
        public PointPromptTool(PointResult result, string prompt, Pointf? start = null)
        {
            this.prompt = prompt;
            this.result = result;
            // A start point makes a rubber line from that point the jig; with no start point no
            // jig is installed.
            if (start != null)
                jig = new RubberLineJig(start.Value);
        }

        public PointPromptTool(PointResult result, string prompt, DrawJig jig)
        {
            this.prompt = prompt;
            this.result = result;
            if (jig != null)
                this.jig = jig;
        }

        internal override void OnEnter()
        {
            host.SetBackgroundImage(prompt);
            if (jig != null)
                host.ActiveJig = jig;
        }

        internal override void OnComplete()
        {
            result.SignalCompletion();
        }

        internal override void OnMouseDown(MouseEventArgs a)
        {
            if (a.Button == MouseButtons.Left)
            {
                if (host.Preview != null)
                {
                    // The preview location is read under a lock on the Preview object itself, and
                    // it takes priority over the raw click position.
                    lock (host.Preview)
                    {
                        result.pointValue = host.Preview.Location;
                    }
                }
                else
                {
                    result.pointValue = host.View.DeviceToWorld(a.Location);
                }
                host.PendingPoint = result.pointValue;
                result.resultStatus = ResultStatus.OK;
                host.ActiveTool = null;
            }
            else if (a.Button == MouseButtons.Right)
            {
                result.resultStatus = ResultStatus.Cancel;
                host.ActiveTool = null;
            }
        }

        internal override bool OnMouseMove(MouseEventArgs a)
        {
            // Every move restarts the overlay at the pointer and reports the move as handled.
            host.Overlay.Restart(a.Location);
            return true;
        }

        internal override void OnMouseUp(MouseEventArgs a) { }
        internal override void OnAbort()
        {
            result.resultStatus = ResultStatus.Cancel;
            host.ActiveTool = null;
        }
    }
}
