/*
 * Straight line entity, also usable as an ISegment2D, holding start and end points SP and EP. The
 * same two points are reached through method pairs, 2D properties and X/Y properties for the
 * property grid. Grips, transforms and the file methods all act on those two fields. Its file
 * data, unlike the other entities here, has no Int16 marker before the points.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using Grand;

namespace Snow
{
    /// <summary>
    /// 线
    /// </summary>
    [Obsolete("改用 AcLine2D")]
    public class DbLine : Entity, ISegment2D
    {
        /// <summary>
        /// The only state; every accessor, grip and file method reads or writes these two points
        /// directly.
        /// </summary>
        internal Point3d SP, EP;

        public DbLine(Point3d sp, Point3d ep)
        {
            SP = sp;
            EP = ep;
        }
        public DbLine()
        {
        }

        /// <summary>
        /// 起点
        /// </summary>
        /// <returns></returns>
        public Point3d StartPoint()
        {
            // Overloads by parameter: with no argument it returns the start, with a point it sets
            // it; EndPoint follows the same pattern.
            return SP;
        }
        /// <summary>
        /// 起点
        /// </summary>
        public void StartPoint(Point3d sp)
        {
            SP = sp;
        }       
        /// <summary>
        /// 终点
        /// </summary>
        /// <returns></returns>
        public Point3d EndPoint()
        {
            return EP;
        }
        /// <summary>
        /// 终点
        /// </summary>
        public void EndPoint(Point3d sp)
        {
            EP = sp;
        }

        /// <summary>
        /// The 2D views come from To2d, and setting one stores value.To3d(), so the Z of the old
        /// point is not kept.
        /// </summary>
        public Point2d Start
        {
            get
            {
                return SP.To2d();
            }
            set
            {
                SP = value.To3d();
            }
        }
        public Point2d End
        {
            get
            {
                return EP.To2d();
            }
            set
            {
                EP = value.To3d();
            }
        }


        public override void Draw(Geometry e)
        {            
            e.DrawLine(SP, EP);
        }

        public override void GetGripPoints(List<Grip> grips)
        {            
            // Data 1 marks the start grip and 2 the end grip.
            grips.Add(new Grip(this, SP,1)); 
            grips.Add(new Grip(this, EP,2)); 
        }

        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            // Only Data 1 moves the start; any other grip value moves the end.
            if ((int)g.Data == 1)
            {
                var sp = SP + offset;
                SP = sp;
            }
            else
            {
                var ep = EP + offset;
                EP = ep;//终点            
            }            
        }
        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);           
            // Start then end, right after the base data; ReadFiele reads them in the same order.
            f.WritePoint3d(SP); 
            f.WritePoint3d(EP);                        
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);            
            var sp = f.ReadPoint3d();
            SP = sp;
            var ep = f.ReadPoint3d();
            EP = ep;                        
        } 
        public override void Transform(Matrax3d m)
        {
            var sp = SP.Transform(m);
            SP = sp;
            var ep = EP.Transform(m);
            EP = ep;            
        }

        /// <summary>
        /// Each setter changes one coordinate of the stored point in place, leaving the other
        /// coordinates as they were.
        /// </summary>
        [Category("直线")]
        [DisplayName("起点X")]
        public double SX
        {
            get
            {
                return SP.X;

            }
            set
            {
                SP.X = value;
            }
        }
        [Category("直线")]
        [DisplayName("起点Y")]
        public double SY
        {
            get
            {
                return SP.Y;

            }
            set
            {
                SP.Y = value;
            }
        }
        [Category("直线")]
        [DisplayName("终点X")]
        public double EX
        {
            get
            {
                return EP.X;

            }
            set
            {
                EP.X = value;
            }
        }
        [Category("直线")]
        [DisplayName("终点Y")]
        public double EY
        {
            get
            {
                return EP.Y;

            }
            set
            {
                EP.Y = value;
            }
        }
    }//end 线
}
