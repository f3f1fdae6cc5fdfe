/*
 * Multi-line text entity holding an insertion point, the text and its height, oblique angle, X
 * scale and alignment code. Drawing passes these to Geometry.DrawMString. Exploding draws into an
 * ExplodeGeometry and collects the entities it builds. Text can be replaced through ReceiveInput
 * or GetText(string), and the file methods store all six fields after the base data.
 */
using System;
using System.Collections.Generic;
using Grand;


namespace Snow
{   
    public class DbMText : Entity
    {
        public Point3d Pt;
        public string text;
        /// <summary>
        /// The oblique value goes through m.TAngle in Transform, so it is handled like an angle;
        /// height is scaled by m.Zoom.
        /// </summary>
        public double height;//文字高
        public double oblique;
        public double xscale;
        public Int32 alignment;//对齐参考

        
        public DbMText(Point3d sp,string t,double h,Int32 ment,double ob,double xs)
        {
            Pt = sp;
            text = t;
            height = h;
            oblique = ob;           
            xscale = xs;
            alignment = ment;

        }
        /// <summary>
        /// Every size is zero here, X scale included, so a default instance has to be filled in,
        /// for example by ReadFiele, before it draws usefully.
        /// </summary>
        public DbMText()
        {
            Point3d sp = new Point3d(0,0,0);
            Pt = sp;
            text = "";
            xscale = 0.0;
            oblique = 0.0;
            height = 0.0;
            alignment = 0;
        }
        #region 功能
        public override void Draw(Geometry e)
        {
            e.EditText("text");
            e.DrawMString(text, Pt, height, oblique, xscale, alignment);
        }

        public override void GetGripPoints(List<Grip> grips)
        {
            // A single grip at the insertion point; its Data is null because MoveGripPoints
            // ignores it and always moves Pt.
            grips.Add(new Grip(this, Pt, null));
        }

        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            var mp = Pt + offset;
            Pt = mp;//goto 当前的点
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WritePoint3d(Pt);
            f.WriteString(text);
            f.WriteDouble(height);
            f.WriteDouble(oblique);
            f.WriteDouble(xscale);  
            // Alignment is stored as 16 bits; the cast keeps only the low 16 bits of larger codes,
            // and ReadFiele widens them back to Int32.
            f.WriteInt16((short)alignment);
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            var mp = f.ReadPoint3d();
            Pt = mp;
            text = f.ReadString();
            height = f.ReadDouble();
            oblique = f.ReadDouble();
            xscale = f.ReadDouble(); 
            alignment = f.ReadInt16();
        }
        /// <summary>
        /// Replaces the whole text with the input and always reports it as accepted.
        /// </summary>
        public override bool ReceiveInput(string txt, object data)
        {
            text = txt;
            return true;
        }

        public override void Transform(Matrax3d m)
        {
            var mp = Pt.Transform(m);
            Pt = mp;
            oblique = m.TAngle(oblique);
            height *= m.Zoom();
        }
       

        /// <summary>
        /// 功能函数 
        /// </summary>
        public void GetText(string txt)
        {
            // Unlike ReceiveInput, this setter also calls Created() after replacing the text.
            text = txt;
            Created();
        }
        public string GetText()
        {
            return text;
        }
        /// <summary>
        /// 打散文本
        /// </summary>
        public override bool Explode(List<Entity> es)
        {
              
            // Null or empty text has nothing to explode and leaves the list untouched.
            if (string.IsNullOrEmpty(text))
            {                
                return false;
            };                

            // Explode reuses Draw: the text is drawn into an ExplodeGeometry, and the entities it
            // built are appended to es.
            ExplodeGeometry ge = new ExplodeGeometry(null);
            Draw(ge);

            es.AddRange(ge.EntityS);
            // Returns true only when the drawing produced at least one entity.
            if(ge.EntityS.Count>0)
            {
                return true;
            }
            return false;
        }
        #endregion
    }//end DbMText
}
