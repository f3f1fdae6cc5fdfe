/*
 * Models a wall opening in elevation: a rectangular hole framed by a left and a right pillar, with
 * a lower and an upper beam, drawn with grid lines, break marks and editable dimensions. Protect
 * owns the two beams and the two pillars, and each of them holds a back-reference to it. Its
 * overall width and height come from their sizes plus the hole size. Each dimension is preceded by
 * an EditText call whose value is either an int, handled by Protect itself, or an object[] of
 * {part, index}, which Protect forwards to that part's ReceiveInput by reflection before
 * refreshing both beams. ProtectForm shows one beam alone through ProtectFormEntity, and
 * ProtectJin draws one bar with optional end hooks.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Snow;
using System.Drawing;
using Grand;

namespace BasePlate
{
    class Protect : Entity
    {
        /// <summary>
        /// Spacing values read by the parts; ProtectPillarBase.DrawFacade subtracts _bf2 and _bf4
        /// from a pillar's width and starts its grid lines _bf4 in from its edge.
        /// </summary>
        public ushort _bf1 = 80;        
        public ushort _bf2 = 30, _bf3 = 30;                
        public ushort _bf4 = 30, _bf5 = 25;
        /// <summary>
        /// Stored as ushort, so the setter narrows the int; ReceiveInput only passes values of 50
        /// or more.
        /// </summary>
        public int HoleWide {
            get
            {
                return _HoleWide;
            }
            set
            {
                _HoleWide = (ushort)value;
            }
        }
        public int HoleHeight {
            get {
                return _HoleHeight;
            }
            set {
                _HoleHeight = (ushort)value;
            }
        }
        public int QW
        {
            get
            {
                return qiangW;
            }
            set
            {
                qiangW =(ushort) value;
            }
        }
        /// <summary>
        /// X of the hole's left edge, equal to the full width of the left pillar; with defaults 200
        /// + 500 = 700.
        /// </summary>
        public int Ldoor {
            get
            {
                return LPill.QW + LPill.QL;
            }
        }
        /// <summary>
        /// Full width of the right pillar, so the hole's right edge lies at Width - Rdoor.
        /// </summary>
        public int Rdoor
        {
            get
            {
                return RPill.QW + RPill.QL;
            }
        }        
        public int Lfe
        {
            get
            {
                return _Lfe;
            }
            set
            {
                _Lfe =(ushort)value;
            }
        }
        /// <summary>
        /// Stacks lower beam, hole and upper beam.
        /// </summary>
        public int Height {
            get {
                return Lower.Height+Upper.Height+HoleHeight;
            }
        }
        /// <summary>
        /// With defaults 700 + 700 + 1500 = 2900.
        /// </summary>
        public int Width {
            get {
                return LPill.QW + LPill.QL + RPill.QW + RPill.QL + HoleWide;
            }
        }
        public Protect() {
            qiangW = 200;
            _Lfe = 30;
            _bf1 = 80;
            _bf2 = 30; _bf3 = 30;
            _bf4 = 30; 
            _bf5 = 25;
            _HoleWide = 1500;
            _HoleHeight = 2000;
            //初始化上梁
            Upper = new UpperBeam_1();
            Upper.protect = this;
            //初始化下梁
            Lower = new LowerBeam_1();
            Lower.protect = this;
            //初始化左劵柱
            LPill = new ProtectPillarBase(this);
            RPill = new ProtectPillarBase(this);
            //计算
            Upper.Update();
            Lower.Update();
        }
        public override void Draw(Geometry g)
        {
            int W = Width;
            g.PushMatrix();
            // Shifts the drawing left by Ldoor plus half the hole, so the hole's centre lands on x
            // = 0; with defaults the shift is -(700 + 750) = -1450. Coordinates below are in the
            // unshifted frame that starts at the left pillar's outer edge.
            g.Translated(new Point3d(-(Ldoor + HoleWide / 2), 0, 0));
            g.SetColor(Color.Red);
            Upper.DrawFacade(g);
            Lower.DrawFacade(g);
            LPill.DrawFacade(g, true);
            RPill.DrawFacade(g, false);
            //画图纸
            g.SetColor(Color.White);            
            // Ground line, extended 200 past both outer edges.
            g.DrawLine(-200, 0, W + 200, 0);
            double h = Lower.JicuH;
            // The line at the lower beam's JicuH height is broken over each pillar's QW part
            // (0..QW and W-RPill.QW..W) and runs on between them and outside them.
            g.DrawLine(-200, h, 0, h);
            g.DrawLine(LPill.QW, h, W - RPill.QW, h);
            g.DrawLine(W, h, W + 200, h);

             // After the next lines, h keeps Height - Upper.JicuH, and the upper break marks below
             // rely on that value.
             h = Height;
            g.DrawLine(-200, h, W + 200, h);
            h -= Upper.JicuH;
            g.DrawLine(-200, h, 0, h);
            g.DrawLine(LPill.QW, h, W - RPill.QW, h);
            g.DrawLine(W, h, W + 200, h);

            // Vertical edges of both QW parts, spanning between the two JicuH levels.
            g.DrawLine(0, Lower.JicuH, 0, Height - Upper.JicuH);
            g.DrawLine(W, Lower.JicuH, W, Height - Upper.JicuH);
            g.DrawLine(LPill.QW, Lower.JicuH, LPill.QW, Height - Upper.JicuH);
            g.DrawLine(W - RPill.QW, Lower.JicuH, W - RPill.QW, Height - Upper.JicuH);

            // Outline of the hole, from Lower.Height up to Lower.Height + HoleHeight.
            double h1 = Lower.Height;
            double h2 = h1 + HoleHeight;
            g.DrawLine(Ldoor, h1, W - Rdoor, h1);
            g.DrawLine(Ldoor, h2, W - Rdoor, h2);
            g.DrawLine(Ldoor, h1, Ldoor, h2);
            g.DrawLine(W - Rdoor, h1, W - Rdoor, h2);
            //画切口
            g.SetColor(Color.Teal);
            Point2d[] pls = new Point2d[6];
            // Break mark geometry: with JicuH = 500, h3 becomes 100 and h4 becomes 200, giving
            // (-200,-100), (-200,200), (-100,200), (-300,300), (-200,300), (-200,600), a zigzag
            // that crosses the beam with 100 to spare at each end.
            double h3 = Lower.JicuH * 0.1; double h4 = Lower.JicuH / 2d - h3;
            h3 *= 2;
            pls[0] = new Point2d(-200, -100);
            pls[1] = new Point2d(-200, h4);
            pls[2] = new Point2d(-200 + h3, h4);
            h4 += h3;
            pls[3] = new Point2d(-200 - h3, h4);
            pls[4] = new Point2d(-200 , h4);
            pls[5] = new Point2d(-200 , Lower.JicuH + 100);
            g.DrawPolyline(pls, false);
            // The same mark is copied W + 400 to the right, placing it at x = W + 200.
            for (int i = 0; i < 6; i++) pls[i].X += W + 400;
            g.DrawPolyline(pls, false);
            // Same construction for the upper beam, offset by h, which still holds Height -
            // Upper.JicuH.
            h3 = Upper.JicuH * 0.1; h4 = Upper.JicuH / 2 - h3;
            h3 *= 2;

            pls[0] = new Point2d(-200, h - 100);
            pls[1] = new Point2d(-200, h + h4);
            pls[2] = new Point2d(-200 + h3, h + h4);
            h4 += h3;
            pls[3] = new Point2d(-200 - h3, h + h4);
            pls[4] = new Point2d(-200, h + h4);
            pls[5] = new Point2d(-200, Height + 100);
            g.DrawPolyline(pls, false);
            for (int i = 0; i < 6; i++) pls[i].X += W + 400;
            g.DrawPolyline(pls, false);

            //画标注
            double X = LPill.QW + LPill.QL;
            // The int given to EditText matches the int branch of ReceiveInput: 0 for the hole
            // width, 1 for the hole height.
            g.EditText(0);
            ThisPlate.DrawRotatedDim(g, 1, new Point2d(X, 0), new Point2d(X + HoleWide, 0), new Point2d(X + HoleWide, -300), false);
            g.EditText(1);
            // The hole height dimension sits 500 right of the outer edge.
            ThisPlate.DrawRotatedDim(g, 1, new Point2d(W, h1), new Point2d(W, h2), new Point2d(W + 500, h2), true);
            g.PopMatrix();
        }

        public override bool ReceiveInput(string txt, object data)
        {
            // An object[] is {part, index}, as tagged by ProtectPillarBase.DrawFacade; the part's
            // ReceiveInput(string, object) is looked up by reflection, public or not, and called
            // with the index.
            if (data is object[])
            {//传输过来的上下梁指针
                object[] m = (object[])data;
                var Method = m[0].GetType().GetMethod("ReceiveInput", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic, null, new Type[] { typeof(string), typeof(object) }, null);
                if (Method != null)
                {
                    var re = Method.Invoke(m[0], new object[] { txt, m[1] });
                    // Beams are refreshed after every forwarded edit, since a pillar's own
                    // ReceiveInput does not update them; the forwarded result is returned even
                    // when false.
                    Upper.Update(); Lower.Update();
                    return (bool)re;
                }
                return false;
            }
            else
            {
                // Any other data must be a boxed int; values of 10 or more are refused.
                int n = (int)data;
                if (n < 10)
                {
                    int i = (int)Text.Val(txt);
                    int num = n;
                    // Text.Val parses the entry, and sizes under 50 are rejected with no change.
                    // Indices below 10 other than 0 and 1 change nothing but still refresh the
                    // beams and return true.
                    if (i < 50) return  false;
                    switch (num)
                    {
                        case 0:
                            HoleWide = i;
                            break;
                        case 1:
                            HoleHeight = i;
                            break;
                    }                    
                    Upper.Update(); Lower.Update();
                    return true;
                }
            }
            return false;
        }
        public override void GetGripPoints(List<Grip> gs)
        {
            {
                // Two button grips at x = 0, on the hole's top edge (Height - Upper.Height equals
                // Lower.Height + HoleHeight) and on its bottom edge, each carrying the beam it
                // stands for.
                gs.Add(new ButtonGrip(this, new Point3d(0, Height - Upper.Height, 0), Upper));
                gs.Add(new ButtonGrip(this, new Point3d(0, Lower.Height, 0), Lower));
            }
        }
        //以下为公共参数
        private ushort qiangW;
        ushort _Lfe;
        public ushort _HoleWide,_HoleHeight;//洞宽洞高
        /// <summary>
        /// Assigned only in the constructor, so they are set for the object's whole life.
        /// </summary>
        LowerBeamBase Upper, Lower;   //上下梁
        ProtectPillarBase LPill, RPill;//左右劵柱
    }
    partial class ProtectForm:Form
    {
        ProtectFormEntity entity;
        /// <summary>
        /// Leaves entity null and adds nothing to snowDraw.
        /// </summary>
        public ProtectForm() {
            InitializeComponent();
            
        }
        /// <summary>
        /// Wraps the given beam in a ProtectFormEntity and adds it to the canvas; ProtectForm_Load
        /// then calls ShowAll.
        /// </summary>
        public ProtectForm(LowerBeamBase e) {
            InitializeComponent();
            entity = new ProtectFormEntity(e);
            snowDraw.AddEntity(entity);            
        }
        private void ProtectForm_Load(object sender, EventArgs e)
        {
            snowDraw.ShowAll();
        }
    }
    /// <summary>
    /// Lets a single beam be drawn and edited on its own canvas; every member returns early when
    /// the beam is null.
    /// </summary>
    class ProtectFormEntity : Entity {
        LowerBeamBase E;
        public ProtectFormEntity(LowerBeamBase e) {
            E = e;
            
        }
        public override void Draw(Geometry e)
        {
            if (E == null) return;
            E.DrawPo(e);
        }
        public override void GetGripPoints(List<Grip> grips)
        {
            if (E == null) return;
            E.GetGripPo(grips,this);
        }
        public override void MoveGripPoints(Grip g, Vector3d offset)
        {
            if (E == null) return;
            E.MoveGripPo(g, offset);
            // Created() follows each grip move, but after input it follows only when the beam
            // accepted the entry.
            Created();
        }
        public override bool ReceiveInput(string txt, object data)
        {
            if (E == null) return false;
            bool IsOk= E.ReceiveInput(txt,data);
            if (IsOk) Created();
            return IsOk;
        }
    }
    /// <summary>
    /// One bar, drawn as a horizontal segment at Y from _x1 to _x2.
    /// </summary>
    class ProtectJin {        
        public SL_JB_ZJ_JJ _jb=SL_JB_ZJ_JJ.diejin;
        double _x1, _x2, _y;
        public double Y
        {
            get
            {
                return _y;
            }
            set
            {
                _y = value;
            }
        }
        public int _lg, _rg;        
        public ProtectJin(SL_JB_ZJ_JJ jb, double x1,double x2, double y,int lg,int rg) {
            _jb = jb;
            _x1 = x1;
            _x2 = x2;
            _y = y;
            _lg = lg;
            _rg = rg;
        }        
        public void Draw(Geometry g) {
            List<Point2d> pl = new List<Point2d>();
            Point2d p1 = new Point2d(_x1, _y);
            Point2d p2 = new Point2d(_x2, _y);
            // A hook is added only when its magnitude is at least 50, and its sign picks up or
            // down; for example, _lg = -100 puts a point 100 below the left end, ahead of it in
            // the polyline.
            if (Math.Abs(_lg) >= 50)
                pl.Add(p1 + Vector2d.YAxis * _lg);
            pl.Add(p1); pl.Add(p2);
            if (Math.Abs(_rg) >= 50)
                pl.Add(p2 + Vector2d.YAxis * _rg);
            g.DrawPolyline(pl, 20, false);
        }
    }
    /// <summary>
    /// Pillar made of two width parts, QW (default 200) and QL (default 500). Both constructors
    /// give the same sizes, but only the second sets protect, which DrawFacade needs.
    /// </summary>
    class ProtectPillarBase {
        internal Protect protect;
        ushort _qw1, _qw2;//_qw1 面宽1部位宽,_qw2 底宽
        public ProtectPillarBase() {
            _qw1 = 200; _qw2 = 500;
        }
        public ProtectPillarBase(Protect pro) {
            _qw1 = 200;_qw2 = 500;
            protect = pro;
        }
        public  int QW
        {
            get
            {
                return _qw1;
            }
            set
            {
                _qw1 = (ushort)value;
            }
        }
        public  int QL
        {
            get
            {
                return _qw2;
            }
            set
            {
                _qw2 = (ushort)value;
            }
        }
        public int Width
        {
            get
            {
                return _qw1 + _qw2;
            }
        }
        public void DrawFacade(Geometry g,bool isL)
        {
            //画分格
            int W = QW + QL - protect._bf2-protect._bf4;
            // Grid spacing: with defaults W = 700 - 30 - 30 = 640, N = 3 and w ≈ 213.33, and the
            // loop from -1 draws N + 1 full-height lines from X to X + W. When W is under 200, N
            // is 0 and only the line at X is drawn.
            int N = W / 200; double w=(double)W/(double)N;
            // The left pillar starts _bf4 from x = 0, and the right pillar starts _bf4 past the
            // hole's right edge.
            double X =isL? protect._bf4 : protect.Ldoor + protect.HoleWide + protect._bf4;
            double Y = protect.Height;
            g.SetColor(Color.Red);
            for (int i = -1; i < N; i++)
            {
                Point2d[] pl = { new Point2d(X, 0), new Point2d(X, Y) };
                g.DrawPolyline(pl, 20, false);
                X += w;
            }
            //画标注
            g.SetColor(Color.Teal);
            // Left dimensions run QW then QL outward from 0, and the right side runs QL then QW,
            // so QW is outermost on both sides. Each is tagged {this, index}, with 0 for QW and 1
            // for QL, matching ReceiveInput.
            if (isL)
            {
                g.EditText(new object[] { this,0});
                ThisPlate.DrawRotatedDim(g, 1, new Point2d(0,0), new Point2d(QW, 0), new Point2d(QW, -300), false);
                g.EditText(new object[] { this,1});
                ThisPlate.DrawRotatedDim(g, 1, new Point2d(QW, 0), new Point2d(Width, 0), new Point2d(Width, -300), false);
            }
            else {
                X = protect.Ldoor + protect.HoleWide;
                g.EditText(new object[] { this, 1});
                ThisPlate.DrawRotatedDim(g, 1, new Point2d(X, 0), new Point2d(X + QL, 0), new Point2d(X + QL, -300), false);
                X += QL;
                g.EditText(new object[] { this, 0});
                ThisPlate.DrawRotatedDim(g, 1, new Point2d(X,0), new Point2d(X+QW, 0), new Point2d(X+QW, -300), false);                
            }
        }
        /// <summary>
        /// Reached through the reflection call in Protect.ReceiveInput; values under 50 and indices
        /// other than 0 and 1 are refused.
        /// </summary>
        public virtual bool ReceiveInput(string txt, object data)
        {
            int i = (int)Text.Val(txt);
            if (i < 50) return false;
            int n = (int)data;
            switch (n)
            {
                case 0:
                    QW = i;
                    break;
                case 1:
                    QL = i;
                    break;
                default:
                    return false;
            }
          
            return true;
        }
    }
}
