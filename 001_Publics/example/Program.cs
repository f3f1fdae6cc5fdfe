using System;
using AutoCAD;
using Publics;

namespace PublicsExample
{
    /// <summary>
    /// Connects Publics' CAD helper to the AutoCAD stand-in, draws a few bars and labels, runs
    /// some of Acad's jobs on them with the replies in the file named by ACAD_INPUT (input.txt
    /// beside the program when unset), and prints each result and the drawing.
    /// </summary>
    internal static class Program
    {
        private static void Main()
        {
            if (Environment.GetEnvironmentVariable("ACAD_INPUT") == null)
                Environment.SetEnvironmentVariable("ACAD_INPUT", AppDomain.CurrentDomain.BaseDirectory + "input.txt");
            var acad = new Acad();
            Console.WriteLine("connected: " + acad.ConnectCAD());
            foreach (var x in new[] { 0.0, 150, 300 })
                ToCAD.Document.AddLine(new[] { x, 0 }, new[] { x, 2400 + x });
            ToCAD.Document.AddText("b200x500", new[] { 1000.0, 500 }, 100);

            Console.WriteLine("picked text: " + acad.PickText("选择文字"));
            var m = acad.MeasuringLength("量取起点", true);
            Console.WriteLine($"measured: length {m[0]:0.##}, angle {m[1]:0.###}");
            Console.WriteLine("bar lengths: " + string.Join(", ", acad.PickLineLength(25, 25, 2, 100, "A", 1)));
            foreach (var s in acad.MB_NormalPositionSection(3))
                Console.WriteLine("section: " + string.Join(" ", s));
            Console.WriteLine("area, length: " + string.Join(", ", acad.MB_DrawPolyLine_GetAreaLength(new[] { 0.0, 3000, 2000, 3000, 2000, 4000, 0, 4000 }, 5)));
            Console.WriteLine("drawing:");
            Console.Write(Host.List());
        }
    }
}
