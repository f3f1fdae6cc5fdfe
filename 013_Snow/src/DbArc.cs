/*
 * Circular arc entity stored as a 3D centre, a radius and start and end angles, with the end
 * points and midpoint derived from them. Creator builds an arc from two points and a bulge value,
 * or a straight AcLine2D when the bulge is tiny or the points nearly coincide. Four grips move the
 * centre or rebuild the circle through start, mid and end. GetBulge turns the arc back into a
 * bulge, and the file methods store the four fields after the base data.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;




using Grand;

namespace Snow
{    
    public class DbArc : Entity
    {
        /// <summary>
        /// Circle is the centre. The angles are measured from the +X axis about +Z, the same way
        /// StartPoint and EndPoint rebuild the ends.
        /// </summary>
        public Point3d Circle;
        public double Radius;
        public double StartAngle;
        public double EndAngle;

        public DbArc(Point3d circle, double radius, double startangle, double endangle)
        {
            Circle = circle;
            Radius = radius;
            StartAngle = startangle;
            EndAngle = endangle;
        }
        public DbArc()
        {
        }

        /// <summary>
        /// Makes an arc from a start point, an end point and a bulge tu; the sign of tu picks the
        /// side of the chord the arc bulges to.
        /// </summary>
        public static Entity Creator(Point2d sp, Point2d ep,double tu)
        {
            // A bulge at or below 0.00873 in magnitude is treated as straight, so for example tu =
            // 0.005 yields a line.
            if(Math.Abs(tu) > 0.00873)
		    {        
                Vector2d v = ep - sp;

                double l = v.Length();
                // Chords of length 1 or less also fall back to a line.
                if(l <= 1)	
		        {return new AcLine2D(sp, ep);}

                // From here v is half the chord; the centre pc is found by stepping from sp along
                // a combination of the half chord and its perpendicular scaled by the negated
                // bulge.
                v *= 0.5;
		
                tu *= -1;
                Vector2d vn = v.Rotate90() * tu;
                vn = (vn + v) * 0.5;

                Point2d pc;
                Vector2d n = vn.Rotate90();
                v = n.R() / tu;
                v += vn;
                pc = sp + v;     

                var arc = new DbArc();
                var c = pc.To3d();
			    arc.Circle = c;
			    // Radius and both angles are measured from the computed centre, so the arc passes
			    // through sp and ep exactly.
			    arc.Radius = (sp - pc).Length();
			    arc.StartAngle = (sp - pc).Angle();
			    arc.EndAngle = (ep - pc).Angle();
                return arc;
		    }
            return new AcLine2D(sp, ep);                
        }
        public override void Draw(Geometry e)
        {
            e.DrawArc(Circle, Radius, StartAngle, EndAngle);
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            // Data 0 is the centre, 1 the start, 2 the end and 3 the arc midpoint; these Grips are
            // made without the entity argument used in the other entity classes.
            grips.Add(new Grip(Circle, 0));
            var a = StartPoint;
            grips.Add(new Grip(a, 1));
            var b = EndPoint;
            grips.Add(new Grip(b, 2));
            var c = MidPoint;
            grips.Add(new Grip(c, 3));
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            int i = (int)g.Data;
            if (i == 0)
            {
                var center = Circle + offset;
                Circle = center;
            }
            else
            {
                // The three current arc points are taken first so that only the dragged one
                // changes before the circle is refit through them.
                Point2d sp = StartPoint.To2d(), mp = MidPoint.To2d(), ep = EndPoint.To2d();
                if (i == 1) sp += offset;
                if (i == 2) ep += offset;
                if (i == 3) mp += offset;
                var circle = Circle2d.CreatorCircle(sp, mp, ep);
                // Three points in a line give no arc, and the arc stays as it was.
                if (circle == null) return;
                Point2d pc = circle.Value.Circle;
                Circle = pc.To3d();
                Radius = circle.Value.Radius;
                // The arc runs counterclockwise, so when the mid point now lies clockwise the ends
                // swap.
                if ((mp - sp) % (ep - sp) < 0) { Point2d t = sp; sp = ep; ep = t; }
                StartAngle = (sp - pc).Angle();
                EndAngle = (ep - pc).Angle();
            }
        }
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteInt16(0);
            f.WritePoint3d(Circle);
            f.WriteDouble(Radius);
            f.WriteDouble(StartAngle);
            f.WriteDouble(EndAngle);
        }
        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            var dim = f.ReadInt16();
            Circle = f.ReadPoint3d();
            Radius = f.ReadDouble();            
            StartAngle = f.ReadDouble() ;
            EndAngle = f.ReadDouble();            
        }
        public override void Transform(Matrax3d m)
        {            
            var c = Circle.Transform(m);
            Circle = c;
            Radius *= m.Zoom();
            StartAngle = m.TAngle(StartAngle);
            EndAngle = m.TAngle(EndAngle);
        }
        /// <summary>
        /// The unit X vector is rotated about Z by StartAngle and scaled; for centre (5,5,0),
        /// radius 10 and angle 0 this gives (15,5,0).
        /// </summary>
        public Point3d StartPoint
        {
            get
            {
                Vector3d axis = new Vector3d(0, 0, 1),             
                     vx = new Vector3d(1, 0, 0);
                Vector3d vs = vx.Rotate(axis, StartAngle) * Radius;
                return Circle + vs;
            }
        }
        public Point3d EndPoint
        {
            get
            {
                Vector3d axis = new Vector3d(0, 0, 1),
                     vx = new Vector3d(1, 0, 0);
                Vector3d ve = vx.Rotate(axis, EndAngle) * Radius;
                return Circle + ve;
            }
        }
        /// <summary>
        /// Built through a 2D Arc2d from the centre, angles and radius; the Z of the centre is not
        /// used here.
        /// </summary>
        public Point3d MidPoint
        {
            get
            {
                var c = Circle.To2d();
		        var a = new Arc2d(c, StartAngle, EndAngle, Radius);
		        return a.MidPoint.To3d();                
            }
        }

        /// <summary>
        /// Exposes Radius to the property grid under the circle category; the Matching flag is set
        /// on it.
        /// </summary>
        [EntityAttribute(Matching = true)]
        [DisplayName("半径")]
        [Category("圆")]
        public double myRadius
        {
            get
            {
                return Radius;
            }
            set
            {
                Radius = value;
            }
        }

        /// <summary>
        /// Returns tan of the angle between the chord and the line from start to midpoint, which is
        /// a quarter of the arc's sweep; a half circle gives an angle of 45 degrees and a magnitude
        /// of 1.
        /// </summary>
        public double GetBulge()
        {           
            Point2d sp = StartPoint.To2d(), ep = EndPoint.To2d();
            var mp = this.MidPoint.To2d();

            var v0 = ep - sp;
            var v = mp - sp;

            // The sign comes from which side of the chord the midpoint lies on, so the result has
            // the sign convention Creator reads.
            int b = v0 % v <= 0 ? 1 : -1;
            var n = v.Normal();
            return Math.Tan(Math.Acos(v0.Normal() * n)) * b;
        }

    }
}
