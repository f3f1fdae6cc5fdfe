using System;

namespace Snow
{
    /// <summary>
    /// Generates circles as GL-style primitives through callbacks, so the same vertices can go
    /// to OpenGL or to a pick test.
    /// </summary>
    internal static class VGL
    {
        internal enum PrimitiveType : uint
        {
            LINE_LOOP = 0x0002,
            POLYGON = 0x0009,
        }

        /// <summary>The outline of a circle of radius r about the origin, as one LINE_LOOP of
        /// subdiv vertices.</summary>
        internal static void DrawCircle(double r, uint subdiv, Action<uint> begin, Action<double, double> vertex, Action end)
        {
            Circle(PrimitiveType.LINE_LOOP, r, subdiv, begin, vertex, end);
        }

        /// <summary>The filled circle, as one POLYGON.</summary>
        internal static void FillCircle(double r, uint subdiv, Action<uint> begin, Action<double, double> vertex, Action end)
        {
            Circle(PrimitiveType.POLYGON, r, subdiv, begin, vertex, end);
        }

        static void Circle(PrimitiveType type, double r, uint subdiv, Action<uint> begin, Action<double, double> vertex, Action end)
        {
            if (subdiv < 3) subdiv = 3;
            begin((uint)type);
            for (uint i = 0; i < subdiv; i++)
            {
                double a = 2 * Math.PI * i / subdiv;
                vertex(r * Math.Cos(a), r * Math.Sin(a));
            }
            end();
        }
    }
}
