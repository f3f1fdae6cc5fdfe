/*
 * Draws a reinforcement outline as one polyline: an open rectangle from (0,0) up to (0,h), across
 * to (w,h) and down to (w,0), with extra end pieces chosen by tp.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Grand;
using Snow;

namespace BasePlate
{
    public static class FDraw
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void DrawKaiKouGuJin(Geometry g, double w, double h, uint tp)
        {
            Point2d a = default(Point2d);
            Point2d item = new Point2d(0.0, h);
            Point2d item2 = new Point2d(w, h);
            Point2d item3 = new Point2d(w, 0.0);
            List<Point2d> list = new List<Point2d>
			{
				a,
				item,
				item2,
				item3
			};
            if (tp < 100u)
            {
                if (tp <= 3u)
                {
                    // For tp 0 to 3, bit 2 sends the start tail left and bit 1 sends the end tail
                    // right, each 200 long. tp 0 gives (200,0) and (w-200,0); tp 3 gives (-200,0)
                    // and (w+200,0).
                    int num = ((tp & 2u) > 0u) ? -1 : 1;
                    int num2 = ((tp & 1u) > 0u) ? 1 : -1;
                    list.Insert(0, list[0] + new Vector2d((double)(num * 200), 0.0));
                    list.Add(list.Last<Point2d>() + new Vector2d((double)(num2 * 200), 0.0));
                }
                else
                {
                    // tp 4 to 99 adds a start hook through (50,30) and (20,0). After (w,0) the
                    // line returns to the origin and climbs through (0,20) to (30,50). tp of 100
                    // or more leaves the rectangle bare.
                    list.Insert(0, a + new Vector2d(20.0, 0.0));
                    list.Insert(0, a + new Vector2d(50.0, 30.0));
                    list.Add(a);
                    list.Add(a + new Vector2d(0.0, 20.0));
                    list.Add(a + new Vector2d(30.0, 50.0));
                }
            }
            g.DrawPolyline(list, 10.0, false);
        }
    }
}
