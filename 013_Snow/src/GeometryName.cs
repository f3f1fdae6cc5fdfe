using System.Collections.Generic;
using System.Drawing;

namespace Snow
{
    /// <summary>
    /// Collects the StartName tags whose strokes, drawn between StartName and EndName, touch the
    /// pick box between pt1 and pt2. Names may nest; each tag is listed once.
    /// </summary>
    internal class GeometryName : GeometryPick
    {
        internal List<object> DataList = new List<object>();
        private readonly Stack<object> names = new Stack<object>();

        internal GeometryName(Context g, Dictionary<string, DimType> d, int w, int h, bool isL, Point pt1, Point pt2)
            : base(g, d, w, h, isL, new Bounds(pt1, pt2))
        {
        }

        public override void StartName(object data)
        {
            // What was drawn before this name is judged now, so it does not count for it.
            Judge();
            names.Push(data);
        }

        public override void EndName()
        {
            Judge();
            if (names.Count > 0) names.Pop();
        }

        private void Judge()
        {
            if (isOK() && names.Count > 0 && !DataList.Contains(names.Peek()))
                DataList.Add(names.Peek());
        }
    }
}
