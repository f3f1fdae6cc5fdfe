/*
 * Runs each Earth parser, calculator and helper on a fixed sample and prints one line per call.
 * Show formats each result, and Main only builds the inputs. The calls share nothing but the
 * scratch string v, which is reset before each call.
 */
using System;
using System.IO;
using Earth;
using Earth.Arith;
using Earth.Beam;
using Earth.Steel;

namespace EarthExample
{
    /// <summary>
    /// Calls Earth's jobs on its own sample input and prints what each gives.
    /// </summary>
    static class Program
    {
        static void Show(string job, string input, object result)
        {
            // A null result, such as a failed parse, prints as "(rejected)".
            Console.WriteLine("{0,-12} {1,-16} -> {2}", job, input, result ?? "(rejected)");
        }

        static void Main()
        {
            string v;
            // C# evaluates arguments left to right, so v is read before Extract can change it
            // through ref, and the original sample is printed.
            v = "4C25/2@3"; Show("BarSpec", v, BarSpec.Extract(ref v));
            v = "250x600+500"; Show("JieMian", v, JieMian.Extract(ref v));
            v = "|Z 2C22,4C25"; Show("BeamJin", v, BeamJin.Extract(ref v, false)?.Data);
            v = "2UAⅡ12R300"; Show("Marker", v, Marker.Extract(ref v));
            v = "12g*R10"; Show("SlotEntry", v, SlotEntry.Extract(ref v));
            v = "YLA12AⅡ15"; Show("SlotCode", v, SlotCode.Extract(ref v));
            v = "300*"; Show("JieMian", v, JieMian.Extract(ref v));

            Show("Explode", "2HA1WB", CountedItem.Explode("2HA1WB").Length + " pairs");
            Show("Explode", "3 x B20", string.Join(" ", CountedItem.Explode(new CountedItem(3, 'B', 20))));

            string err = "";
            Show("Exp.Eval", "x^2+y^2+3*x", Exp.Eval("x^2+y^2+3*x", ref err, false, "x", 3, "y", 4));

            var ring = new Polygon2<double>(new[] { new Point2<double>(0, 0), new Point2<double>(4, 0), new Point2<double>(4, 3), new Point2<double>(0, 3) });
            // The ring is a 4 by 3 rectangle, so (1,1) lies inside and (5,1) lies outside it.
            Show("Polygon2", "4 x 3 ring", "area " + ring.Area() + ", (1,1) in " + ring.PointInPolygon(new Point2<double>(1, 1)) + ", (5,1) in " + ring.PointInPolygon(new Point2<double>(5, 1)));

            // The same path is checked while the file exists and again after it is deleted.
            string file = Path.GetTempFileName();
            Show("FileOccupy", "new temp file", API.FileOccupy(file));
            File.Delete(file);
            Show("FileOccupy", "deleted file", API.FileOccupy(file));
        }
    }
}
