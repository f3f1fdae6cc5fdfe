/*
 * Collects one row of data at a time between Start and End and turns it into output. BookOutput
 * builds Hashtable rows through Block and MiddleExplain and sends the whole list over a local
 * named pipe. BookOutputF keeps BlockF objects and turns them into string arrays on request. Every
 * setter and Add method writes into the current block held in TU, so it must run after Start and
 * before End; outside that window TU is null. MiddleExplain stores lengths, couplers and drawn
 * points, and normalizes the points only when its row is written.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Grand
{
    /// <summary>
    /// Holds the fields of one row. GetData turns it into a Hashtable keyed by short codes, or
    /// returns null when isErr finds the row incomplete.
    /// </summary>
    internal class Block
    {
        internal JB_2ZJ JBZJ;
        internal int SL;
        internal int JSL;

        public Block()
        {
        }
        internal Hashtable GetData()
        {
            if (isErr()) return null;
            var hst = new Hashtable();
            if (GJM != "") hst.Add("GJM", GJM);
            hst.Add("JBZJ", JBZJ.ToString());
            // The quantity text is SL alone when JSL is 0 or 1, and "SL*JSL" otherwise; SL 4 with
            // JSL 3 gives "4*3".
            hst.Add("SL", SL + (JSL <= 1 ? "" : "*" + JSL));
            if(BZ!="") hst.Add("BZ", BZ);
            // With BH set, the end types are not written: GetData receives a local null for both
            // ends and no ZD or YD key is added.
            if(BH != "")
            {
                hst.Add("BH", BH);
                TypePoint P = null;
                Points.GetData(hst, ref P,ref P);
                return hst;
            }
            else
            {
                Points.GetData(hst, ref SPoint, ref EPoint);
                if (SPoint != null) hst.Add("ZD", SPoint.Data);
                if (EPoint != null) hst.Add("YD", EPoint.Data);
            }
            return hst;
        }
        private bool isErr()
        {
            // && binds tighter than ||, so the row fails on an empty JBZJ, on a zero SL, or when
            // Points is null and BH is empty together.
            return JBZJ.IsEmpty || SL == 0 || Points == null && BH == "";
        }
        internal void AddLength(SLength len)
        {
            if (Points == null) Points = new MiddleExplain();
            Points.AddLength(len);
        }
        internal void AddLength(int len1, int len2)
        {
            if (Points == null) Points = new MiddleExplain();
            Points.AddLength(new SLength(len1, len2));
        }

        internal void AddJentou(string typ, int len)
        {
            if (Points == null) Points = new MiddleExplain();
            Points.AddJentou(typ, len);
        }

        internal string GJM = "";
        internal string BZ = "";
        internal string BH = "";
        internal MiddleExplain Points = new MiddleExplain();

        internal TypePoint SPoint;
        internal TypePoint EPoint;
        internal int Length;


    }
    /// <summary>
    /// An end type with optional numeric values. A null or empty value list is stored as null, so
    /// Data then yields just the type.
    /// </summary>
    internal class TypePoint
    {
        private string m_type;
        private int[] m_lens;

        internal string Types { get { return m_type; } }

        internal TypePoint(string t, params int[] ls)
        {
            m_type = t;
            if (ls != null && ls.Length > 0) m_lens = ls;
        }

        internal string[] Data
        {
            get
            {
                // Puts the type first and each value as text after it; type "A" with 30 and 40
                // gives {"A","30","40"}.
                if (m_lens == null || m_lens.Length == 0) return new string[] { m_type };
                var strs = new string[m_lens.Length + 1];
                strs[0] = m_type;
                for (int i = 0; i < m_lens.Length; i++)
                {
                    strs[i + 1] = m_lens[i].ToString();
                }
                return strs;
            }
        }

        /// <summary>
        /// Reads m_type[0], so it requires a non-empty type string.
        /// </summary>
        internal bool IsShi() { 
            return m_type[0] == '丝' || m_type[0] == '套' || m_type =="反丝"; 
        }
         
    }
    /// <summary>
    /// The middle part of a row: lengths, couplers and drawn points. Couplers are kept as two
    /// parallel lists that AddJentou keeps in step, and each point carries a third value B through
    /// unchanged.
    /// </summary>
    internal class MiddleExplain
    {
        /// <summary>
        /// Cached delegate for ac, filled on the first GetData and shared by all instances.
        /// </summary>
        private static Func<SLength, string> ab;

        List<Point> Points = new List<Point>(8);
        List<SLength> Lengths = new List<SLength>(8);

        List<string> Jtous = new List<string>(8);
        List<int> Jlens = new List<int>(8);

        public void AddLength(SLength len)
        {
            Lengths.Add(len);
        }
        public void AddJentou(string typ, int len)
        {
            Jtous.Add(typ);
            Jlens.Add(len);
        }
        public void AddPoint(double x, double y,double t)
        {
            Points.Add(new Point(x,y,t));
        }

        /// <summary>
       /// 横垂平移
       /// </summary>
        void ZPoint()
        {
            // Normalizes the drawn points in place in four steps. It moves them to the origin,
            // rotates them so the longest extent runs along +X, moves them again so no coordinate
            // is negative, then negates Y. Fewer than two points return at once, so a single point
            // is left as given, with Y not negated.
            if (Points.Count < 2) return;
            //横向平移
            double minX = Points[0].X, minY = Points[0].Y;
            double nx=0, ny=0;
            for (int i = 1; i < Points.Count; i++)
            {
                if (minX > Points[i].X) minX = Points[i].X;
                if (minY > Points[i].Y) minY = Points[i].Y;
            }
            // After this pass the smallest X and the smallest Y are both 0.
            for (int i = 0; i < Points.Count; i++)
            {
                Points[i] = Points[i].Add(-minX, -minY);
            }
            double mm = 0;
            double x0 = Points[0].X, y0 = Points[0].Y;
            // For each consecutive pair with non-zero length, projects every point onto the unit
            // direction starting at point i. The spread between the lowest and highest projection
            // is the extent along that direction. The largest extent wins, keeping its direction
            // in nx, ny and its start in x0, y0. mmx and mxx start at 0, which is point i's own
            // projection.
            for (int i = 0; i < Points.Count - 1; i++)
            {
                minX = Points[i + 1].X - Points[i].X;
                minY = Points[i + 1].Y - Points[i].Y;
                double mmx = 0, mxx = 0;
                var mL = Math.Sqrt(minX * minX + minY * minY);
                if (double.IsNaN(mL) || mL == 0) continue;
                minX = minX / mL;
                minY = minY / mL;
                for (int j = 0; j < Points.Count; j++)
                {
                    mL = (minX * (Points[j].X - Points[i].X) + minY * (Points[j].Y - Points[i].Y));
                    if (mmx > mL) mmx = mL;
                    if (mxx < mL) mxx = mL;
                }
                mL = mxx - mmx;
                if (mm < mL) 
                {
                    mm = mL; nx = minX; ny = minY;
                    x0 = Points[i].X;
                    y0 = Points[i].Y;
                }
            }
            // Rotates only when some extent was found and the winning direction is not already
            // horizontal. The sign flips leave a near-vertical direction (|ny| above 0.9986)
            // pointing to +Y, and any other direction with nx not negative.
            if (mm != 0 && ny != 0)
            {
                if (nx > 0)
                {
                    if (ny < -0.9986)
                    {
                        nx = -nx; ny = -ny;
                    }
                }
                else if (!(ny > 0.9986))
                {
                    nx = -nx; ny = -ny;
                }
                  
                // R is minus the direction's angle, so rotating about (x0, y0) by R lays that
                // direction on +X. For example, points (0,0) and (0,10) give direction (0,1) and R
                // = -π/2, and (0,10) becomes (10,0).
                var R = -Math.Atan2(ny, nx);
                var r = Math.Cos(R);
                var f = Math.Sin(R);
                minX = minY = 0;
                for (int i = 0; i < Points.Count; i++)
                {
                    double x = Points[i].X - x0, y = Points[i].Y - y0;
                    nx = r * x - f * y;
                    ny = f * x + r * y;
                    // Values within 0.00001 of zero snap to 0 to drop rounding noise from the
                    // rotation.
                    if (nx > -0.00001 && nx < 0.00001) nx = 0;
                    if (ny > -0.00001 && ny < 0.00001) ny = 0;

                    if (i == 0)
                    {
                        minX = nx;
                        minY = ny;
                    }
                    else
                    {
                        if (minX > nx) minX = nx;
                        if (minY > ny) minY = ny;
                    }
                    Points[i] = new Point(nx, ny, Points[i].B);
                }
                for (int i = 0; i < Points.Count; i++)
                {
                    Points[i] = Points[i].Add(-minX, -minY);
                }
            }
            // Negates Y for every point, also when no rotation took place.
            for (int i = 0; i < Points.Count; i++)
            {
                Points[i] = Points[i].Fan();
            }
        }



        /// <summary>
        /// Writes the lengths (CD), couplers (JT) and the normalised drawn points (ZB) into the row.
        /// The end types are passed on as they are.
        /// </summary>
        public void GetData(Hashtable hst, ref TypePoint sp, ref TypePoint ep)
        {
            // ZPoint rewrites Points in place, so each further GetData call transforms the already
            // transformed points again, including another Y negation.
            if (ab == null) ab = ac;
            if (Lengths.Count > 0) hst["CD"] = Lengths.Select(ab).ToArray();
            // Each JT entry is the coupler type followed by its length; type "A" with 25 gives
            // "A25".
            if (Jtous.Count > 0) hst["JT"] = Jtous.Select((t, i) => t + Jlens[i]).ToArray();
            if (Points.Count > 0)
            {
                ZPoint();
                // Each ZB entry is "X,Y,B" taken from the normalized points.
                hst["ZB"] = Points.Select(p => p.X + "," + p.Y + "," + p.B).ToArray();
            }
        }

        private static string ac(SLength tt)
        {
            return tt.ToString();
        }

        struct Point
        {
            public double X;
            public double Y;
            public double B;
            public Point(double x, double y,double b) { X = x; Y = y;B = b; }
            public Point Add(double x, double y)
            {
                return new Point(X + x, Y + y, B);
            }
            public Point Fan()
            {
                return new Point(X, -Y, B);
            }
        }
    }
    /// <summary>
    /// Builds rows for sending. The list starts with an identifier string, and each End that yields
    /// a row appends its Hashtable.
    /// </summary>
    public class BookOutput
    {
        Block TU;
        List<object> arrL= new List<object>();
        //部品号
        string GJM = "";
        public BookOutput()
        {
            arrL.Add("01钢筋数据");
        }
        public BookOutput(string id)
        {
            arrL.Add(id);
        }

        /// <summary>
        /// Starts a new current row and applies any pending Name. A row still open is replaced
        /// without being added.
        /// </summary>
        public void Start()
        {
            TU = new Block();
            if (GJM != "") TU.GJM = GJM;
        }
        /// <summary>
        /// Applies Name again so a name set during the row still counts. GJM is cleared only when
        /// the row is kept, so after a rejected row the name carries over to the next one. TU is
        /// cleared either way.
        /// </summary>
        public void End()
        {
            if (TU == null) return;
            if (GJM != "") TU.GJM = GJM;
            var hst = TU.GetData();
            if(hst !=null)
            {
                arrL.Add(hst);
                GJM = "";
            }
            TU = null;
        }

        public string Name
        {
            set { GJM = value.Trim(); }
        }
        public JB_2ZJ JBZJ
        {
            set { TU.JBZJ = value; }
        }
        public SL_JB_ZJ SLJBZJ
        {
            set {
                TU.JBZJ = new JB_2ZJ( value.JB, value.ZJ);
                TU.SL = value.SL;
            }
        }
        public int SL
        {
            set { TU.SL = value; }
        }
        public int JSL
        {
            set { TU.JSL = value; }
        }
        public string BeiZhu
        {
            // The first remark is trimmed on both sides. Later ones are appended with only
            // trailing spaces removed and no separator.
            set { if (TU.BZ == "") TU.BZ = value.Trim();else TU.BZ+=value.TrimEnd(); }
        }
        public void SetLwg(string t, params int[] ls)
        {
            TU.SPoint = new TypePoint(t, ls);
        }
        public void SetRwg(string t, params int[] ls)
        {
            TU.EPoint = new TypePoint(t, ls);
        }
        public void AddLength(SLength len)
        {
            TU.AddLength(len);
        }
        public void AddBH(string t)
        {
            TU.BH = t;
        }
        public void AddLength(int len1,int len2)
        {
            TU.AddLength(len1,len2);
        }

        /// <summary>
        /// A type starting with 'T', 'S' or 'F' is passed to Text.Replace at index 0 with a
        /// substitute character. Other types, null and "" go through unchanged.
        /// </summary>
        public void AddJentou(string typ, int len = 0)
        {
            if (typ != null && typ.Length > 0)
            {
                if (typ[0] == 'T') typ = Text.Replace(typ,0, '套');
                else if (typ[0] == 'S') typ = Text.Replace(typ,0, '丝');
                else if (typ[0] == 'F') typ = Text.Replace(typ,0, '反');
            }
            TU.AddJentou(typ, len);
        }

        public void AddPoint(double x, double y, double t)
        {
            TU.Points.AddPoint(x,y,t);
        }

        /// <summary>
        /// Sends only when at least one row follows the identifier. The list is serialized on a
        /// background thread, so that thread does not keep the process alive.
        /// </summary>
        public void SendOut()
        {
            if (arrL.Count < 2) return;
            var th = new System.Threading.Thread(WriteRoes);
            th.IsBackground = true;
            th.Start(arrL);
        }

        /// <summary>
        /// Connects to a named pipe on the local machine ("."), waiting up to 5000 ms. It writes
        /// the list with BinaryFormatter and waits for the reader to drain it. Any exception, such
        /// as a connect timeout, is caught and ignored, so the caller is not told.
        /// </summary>
        static void WriteRoes(object data)
        {
            try
            {
                var ss = new System.IO.Pipes.NamedPipeClientStream(".","北京易精软件B", System.IO.Pipes.PipeDirection.Out, System.IO.Pipes.PipeOptions.None, System.Security.Principal.TokenImpersonationLevel.Impersonation);
                ss.Connect(5000);
                var bf = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
                bf.Serialize(ss, data);
                ss.WaitForPipeDrain();
                ss.Dispose();
            }catch 
            {
            }
        }

    }


    /// <summary>
    /// Keeps every ended block and builds string-array rows on demand in ToList. Unlike BookOutput,
    /// End keeps a block even when it will produce no row.
    /// </summary>
    public class BookOutputF
    {

        BlockF TU;
        List<BlockF> Blocks = new List<BlockF>();
        //部品号
        string GJM = "";
        public BookOutputF()
        {

        }

        /// <summary>
        /// Skips blocks for which GetBefore returns null. The first row's first element is then
        /// replaced with the Name value, overwriting that block's GJM.
        /// </summary>
        public List<object> ToList()
        {
            var results= new List<object>();
            for (int i = 0; i < Blocks.Count; i++)
            {
                var nn = Blocks[i].GetBefore();
                if (nn != null) results.Add(nn);
            }
            if (results.Count > 0 && results[0] is string[])//列头
            {
                var ss = results[0] as string[];
                ss[0] = GJM;
            }
            return results;
        }

        public void Start()
        {
            TU = new BlockF();
        }
        public void End()
        {
            if (TU == null) return;
            Blocks.Add(TU);
            TU = null;
        }

        public string Name
        {
            set { GJM = value; }
        }

        public void SetJBZJ(int jb, float zj)
        {
             TU.JBZJ = new JB_2ZJ((JB)jb, (ZJ)zj);
        }

        public JB_2ZJ JBZJ
        {
            set { TU.JBZJ = value; }
        }
        public SL_JB_ZJ SLJBZJ
        {
            set
            {
                TU.JBZJ = new JB_2ZJ(value.JB, value.ZJ);
                TU.SL = value.SL;
            }
        }
        public int SL
        {
            set { TU.SL = value; }
        }
        public int JSL
        {
            set { TU.JSL = value; }
        }
        public string BeiZhu
        {
            // Unlike BookOutput, each remark replaces the previous one.
            set { TU.BZ = value.Trim(); }
        }
        public void SetLwg(int id,string len)
        {
            TU.SetLwg((ushort)id, len);
        }
        public void SetRwg(int id, string len)
        {
            TU.SetRwg((ushort)id, len);
        }
        public void AddLength(SLength len)
        {
            TU.AddLength(len);
        }
        public void AddLength(int len1, int len2)
        {
            TU.AddLength(len1, len2);
        }

        public void AddJentou(string typ, int len = 0)
        {
            if (typ != null && typ.Length > 0)
            {
                if (typ[0] == 'T') typ = Text.Replace(typ, 0, '套');
                else if (typ[0] == 'S') typ = Text.Replace(typ, 0, '丝');
                else if (typ[0] == 'F') typ = Text.Replace(typ, 0, '反');
            }
            TU.AddJentou(typ, len);
        }

    }
    /// <summary>
    /// One row for BookOutputF, holding lengths, couplers and left and right end values. GetBefore
    /// produces a row only when there are lengths and no couplers.
    /// </summary>
    internal class BlockF
    {
        internal JB_2ZJ JBZJ;
        internal int SL;
        internal int JSL;

        internal string GJM = "";
        internal string BZ = "";

        List<SLength> Lengths = new List<SLength>(8);
        List<JTOU> Jtous = new List<JTOU>(8);
        HOOT LWG, RWG;

        internal void AddLength(SLength len)
        {
            Lengths.Add(len);
        }
        internal void AddLength(int len1, int len2)
        {
            Lengths.Add(new SLength(len1, len2));
        }

        internal void AddJentou(string typ, int len)
        {
            Jtous.Add(new JTOU(typ, len));
        }

        string LenTexe
        {
            get
            {
                var ss = Lengths.Select(tt => tt.ToString()).ToArray();
                return string.Join(";", ss);
            }
        }
        /// <summary>
        /// Same quantity rule as Block: "SL" when JSL is below 2, and "SL*JSL" otherwise.
        /// </summary>
        string SLTexe
        {
            get
            {
                if (JSL < 2) return SL.ToString();
                return SL + "*" + JSL;
            }
        }

        internal object GetBefore()
        {
            if (Lengths.Count == 0) return null;
            if(Jtous.Count <=0)
            {
                // The code is "1" followed by the two-digit left and right ids; ids 3 and 12 give
                // "10312". Ends never set are default structs with id 0, giving "00", and a null
                // LEN that appends nothing.
                string hTr = "1" + LWG.N + RWG.N;
                var sb = new StringBuilder();
                sb.Append(LWG.LEN);
                // A ';' follows only when text is already present, so an empty left value adds no
                // leading separator. Left "100", lengths whose text is 2000 and 300, and right
                // "50" give "100;2000;300;50".
                if (sb.Length > 0) sb.Append(';');
                sb.Append(LenTexe);
                if (sb.Length > 0) sb.Append(';');
                sb.Append(RWG.LEN);
                // Seven columns: name, end code, lengths, JBZJ text, quantity, remark and an empty
                // last column.
                return new string[] {GJM,  hTr,sb.ToString(),JBZJ.ToString(), SLTexe ,  BZ,""};
            }
            return null;
        }
        internal void SetLwg(ushort id,string len)
        {
            LWG = new HOOT(id, len);
        }
        internal void SetRwg(ushort id, string len)
        {
            RWG = new HOOT(id, len);
        }
        struct JTOU
        {
            public string TYPE;
            public int LEN;
            public JTOU(string t, int len) { TYPE = t; LEN = len; }
        }
        struct HOOT
        {
            public ushort ID;
            public string LEN;
            public HOOT(ushort id, string len) { ID = id; LEN = len; }

            /// <summary>
            /// Pads one-digit ids with a leading zero; ids of three or more digits stay longer.
            /// </summary>
            public string N { get {
                    var ss = ID.ToString();
                    if (ss.Length == 1) return "0" + ss;
                    return ss;
                } }
        }
    }
}
