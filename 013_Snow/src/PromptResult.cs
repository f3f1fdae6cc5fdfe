/*
 * Holds the results filled in while a command thread waits in Editor. Each result keeps the
 * Editor's AutoResetEvent. Stop sets it once and then drops the reference, so further Stop calls
 * do nothing. Status starts as None and StringResult as "" until they are filled. Subclasses add a
 * point with its screen position and key, a string value, or an entity array with its flags and
 * pick bound.
 */
using System;
using Grand;
using System.Windows.Forms;
using System.Threading;
using System.Drawing;

namespace Snow
{
    public class PromptResult
    {
        internal PromptStatus my_Status;
        internal String my_StringResult;
        internal AutoResetEvent Event;


        internal PromptResult(AutoResetEvent e)
        {
            Event = e;
            my_Status = PromptStatus.None;
            my_StringResult = "";
        }
        internal void Stop()
        {
            if (Event != null)
            {
                Event.Set();
                Event = null;
            }
        }
        public PromptStatus Status { get { return my_Status; } }
        public String StringResult { get { return my_StringResult; } }
    }
    public class PromptPointResult : PromptResult
    {
        internal Point3d my_Point;
        internal Point my_FPoint;
        internal Keys my_KeyCode;
        internal PromptPointResult(AutoResetEvent e)
            : base(e)
        {

        }
        public Point3d Value { get { return my_Point; } }
        public Point Point { get { return my_FPoint; } }
        public Keys KeyCode { get { return my_KeyCode; } }
    }
    public class PromptInputString : PromptResult
    {
        internal PromptInputString(AutoResetEvent e)
            : base(e)
        {
        }
        public string Value { get { return my_StringResult; } }
    }
    public class PromptEntitySResult : PromptResult
    {
        internal bool Alone = false;
        internal Entity[] myES;
        /// <summary>
        /// Defaults to Bound2d.Infinity when no box was recorded. ExtendEntity reads Bound to
        /// decide which end of a segment to extend.
        /// </summary>
        internal Bound2d mBound = Bound2d.Infinity;
        internal PromptEntitySResult(AutoResetEvent e)
            : base(e)
        {
        }
        public Entity[] Value { get { return myES; } }
        public bool IsOK { get { return my_Status == PromptStatus.OK; } }
        public bool isAlone { get { return Alone; } }
        public Bound2d Bound { get { return mBound; } }
    }
}
