using System.Collections.Generic;
using System.Linq;
using Grand;
using Snow;

namespace BasePlate
{
    /// <summary>
    /// A wall's rebar: the bar lines it holds, drawn, moved and saved with it. Only what the rebar
    /// line tools use is here; the wall itself (its outline, ties, material list) is the walls'
    /// part.
    /// </summary>
    class WallGrap : Entity
    {
        readonly List<SteelLine> lines = new List<SteelLine>();

        public void AddSteelLine(SteelLine s)
        {
            lines.Add(s);
        }

        /// <summary>The wall's bar nearest the picked point, or null for a wall without bars.</summary>
        public SteelLine PickSteelLine(Editor t, Point3d pt)
        {
            var p = pt.To2d();
            return lines.OrderBy(s => (new SegmentLine2d(s.StartPoint, s.EndPoint).DistLatelyPoint(p) - p).Length()).FirstOrDefault();
        }

        public override void Draw(Geometry g)
        {
            foreach (var s in lines)
                s.Draw(g);
        }

        public override void Transform(Matrax3d m)
        {
            foreach (var s in lines)
                s.Transform(m);
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteInt32(lines.Count);
            foreach (var s in lines)
                s.WriteFiele(f);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            lines.Clear();
            for (int i = f.ReadInt32(); i > 0; i--)
            {
                var s = new SteelLine();
                s.ReadFiele(f);
                lines.Add(s);
            }
        }
    }
}
