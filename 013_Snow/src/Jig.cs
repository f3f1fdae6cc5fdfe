/*
 * Provides rubber-band previews for interactive prompts. Each DrawJig subclass stores what it
 * needs at construction and overrides WorldDraw, which receives the current point pt and a
 * Geometry g. From these it draws one of the following: a line from a fixed point, a translucent
 * box, a polyline whose last vertex follows pt, a rectangle, transformed copies of entities, or
 * one entity moved to pt. Base points are passed to the DrawJig constructor.
 */
using System.Collections.Generic;
using System.Drawing;
using Grand;

namespace Snow
{
    public class RubberLineJig : DrawJig
    {
        internal Point3d mPoint;
        public RubberLineJig(Point3d? pf, Point3d pt)
            : base(pf)
        {
            mPoint = pt;
        }
        public override void WorldDraw(Point3d pt, Geometry g)
        {
            g.SetColor(Color.White);
            g.DrawLine(mPoint, pt);
        }
    }
    public class BoundsJig : DrawJig
    {
        public Point3d Point;
        public BoundsJig(Point3d pt)
            : base()
        {
            Point = pt;
        }
        public override void WorldDraw(Point3d pt, Geometry g)
        {
            Bound2d box = new Bound2d(Point.To2d(), pt.To2d());
            GL.glEnable(GL.GL_BLEND);
            // Dragging leftward (start X greater than the current X) fills the box green, and
            // rightward fills it blue. Both use alpha 0.3, and blending is switched on only for
            // this fill.
            if (Point.X > pt.X)
            {
                GL.glColor4d(0, 255, 0, 0.3);

            }
            else
            {
                GL.glColor4d(0, 0, 255, 0.3);
            }
            GL.glBegin(GL.GL_QUADS);
            GL.glVertex2d(box.X1, box.Y1);
            GL.glVertex2d(box.X2, box.Y1);
            GL.glVertex2d(box.X2, box.Y2);
            GL.glVertex2d(box.X1, box.Y2);
            GL.glEnd();
            GL.glDisable(GL.GL_BLEND);
            if (Point.X > pt.X)
            {// 按照线型填充
                // In the leftward case the outline is also drawn stippled; stippling is switched
                // off after the four edges so later drawing is unaffected.
                GL.glEnable(GL.GL_LINE_STIPPLE);
            }
            g.SetColor(Color.White);
            g.DrawLine(box.X1, box.Y1, box.X2, box.Y1);
            g.DrawLine(box.X2, box.Y1, box.X2, box.Y2);
            g.DrawLine(box.X2, box.Y2, box.X1, box.Y2);
            g.DrawLine(box.X1, box.Y2, box.X1, box.Y1);
            if (Point.X > pt.X)
            {// 关闭线型填充
                GL.glDisable(GL.GL_LINE_STIPPLE);
            }
        }
    }
    public class Polyline2DJig : DrawJig
    {
        IList<Point2d> Pts;
        double Width;
        Color Color;
        public Polyline2DJig(Point2d pt, IList<Point2d> pts, Color color, double w = 1)
            : base(pt.To3d())
        {
            Pts = pts;
            Width = w;
            Color = color;
        }
        public override void WorldDraw(Point3d pt, Geometry g)
        {
            g.SetColor(Color);
            // Overwrites the last element of the caller's list on every draw. The list must
            // already hold a placeholder last vertex, and the caller sees the last cursor position
            // after the drag.
            Pts[Pts.Count - 1] = pt.To2d();
            g.DrawPolyline(Pts, Width, false);
        }
    }
    public class Rectang2DJig : DrawJig
    {
        Point2d spt;
        double Width;
        Color Color;
        public Rectang2DJig(Point2d sp, Color color, double w = 1)
        {
            spt = sp;
            Width = w;
            Color = color;
        }
        public override void WorldDraw(Point3d pt, Geometry g)
        {
            Bound2d box = new Bound2d(spt, pt.To2d());
            g.SetColor(Color);
            // The four corners taken from spt and pt are drawn as a closed polyline.
            Point2d[] pts = new Point2d[4] {
            new Point2d(box.X1, box.Y1),
            new Point2d(box.X2, box.Y1) ,
            new Point2d(box.X2, box.Y2) ,
            new Point2d(box.X1, box.Y2) };
            g.DrawPolyline(pts, Width, true);
        }
    }
    public class CopyEntityJig : DrawJig
    {
        internal Entity[] Entitys;
        Point3d Pf;
        int Mod;//0为 位移 1为镜像
        public CopyEntityJig(Point3d pt, Entity[] es, int mod = 0)
            : base(pt)
        {
            Pf = pt;
            Entitys = es;
            Mod = mod;
        }
        public override void WorldDraw(Point3d pt, Geometry g)
        {
            foreach (var item in Entitys)
            {
                g.SetColor(item.Color);
                // A fresh copy is transformed on each draw, so the original entities are not moved
                // by the preview.
                Entity es = item.Copy();
                Matrax3d matrax = Matrax3d.Normal;
                // Mod 0 moves the copy by pt - Pf and Mod 1 mirrors it across the line from Pf to
                // pt. Any other value leaves the matrix at Matrax3d.Normal.
                if (Mod == 0)
                {
                    matrax = Matrax3d.CreateTranslated(pt - Pf);
                }
                else if (Mod == 1)
                {
                    matrax = Mirror(pt);
                }
                es.Transform(matrax);
                es.Draw(g);
            }
            g.SetColor(Color.White);
            g.DrawLine(Pf, pt);
        }
        public Matrax3d Mirror(Point3d pt)
        {
            var v = pt - Pf;
            v.Z = 0;
            // v is flattened to the XY plane. X axis × v points along +Z or -Z depending on which
            // side of the X axis v lies, and that axis sets the direction of the rotations below.
            var v1 = (new Vector3d(1, 0, 0) % v).Normal();
            var d = v.To2d().Angle(new Vector2d(1, 0));
            // Combines a move of Pf to the origin, a rotation through the mirror line's angle, a
            // flip of Y, the inverse rotation and a move back, which mirrors across the line
            // through Pf.
            var m = Matrax3d.CreateTranslated(new Vector3d(Pf.X, Pf.Y, 0)) *
                Matrax3d.CreateRotate(v1, d) *
                Matrax3d.CreateScaled(1, -1, 1) *
                Matrax3d.CreateRotate(v1, -d) *
                Matrax3d.CreateTranslated(new Vector3d(-Pf.X, -Pf.Y, 0));
            return m;
        }
    }
    public class PlaceEntityJig : DrawJig
    {
        internal Entity Entity;
        public PlaceEntityJig(Entity es)
            : base(null)
        {
            Entity = es;
        }
        public override void WorldDraw(Point3d pt, Geometry g)
        {
            // PushMatrix and PopMatrix keep the translation to pt from affecting whatever is drawn
            // after this jig.
            g.PushMatrix();
            g.Translated(pt);
            g.SetColor(Entity.Color);
            Entity.Draw(g);
            g.PopMatrix();
        }
    }
}
