using System.ComponentModel;

namespace BasePlate
{
    /// <summary>
    /// The settings FreeDrawControl's grid edits and its buttons hand to the rebar tools.
    /// </summary>
    class FreeDrawSetup
    {
        /// <summary>The next bar number; the digits after Ⓑ count up with each bar.</summary>
        [Category("钢筋"), DisplayName("编号")]
        public string BHao { get; set; } = "Ⓑ1";

        /// <summary>The spec: "4B14@100" (a count, or a spacing to count the bars by), "B14@150".</summary>
        [Category("钢筋"), DisplayName("钢筋")]
        public string JJB { get; set; } = "B14@150";

        [Category("钢筋"), DisplayName("起步距")]
        public int QBL { get; set; } = 50;

        [Category("钢筋"), DisplayName("原材长度")]
        public int YuanCan { get; set; } = 9000;

        [Category("钢筋"), DisplayName("起端")]
        public SteelEnd LWG { get; set; }

        [Category("钢筋"), DisplayName("终端")]
        public SteelEnd RWG { get; set; }

        [Category("钢筋"), DisplayName("起端保护层")]
        public int SBaoHu { get; set; }

        [Category("钢筋"), DisplayName("终端保护层")]
        public int EBaoHu { get; set; }

        /// <summary>0 搭接, 1 单面焊, 2 双面焊, 3 直接.</summary>
        [Category("接头"), DisplayName("接头类型")]
        public int JeTouType { get; set; }

        /// <summary>The overlap, a formula of the diameter 钢筋长.</summary>
        [Category("接头"), DisplayName("接头长度")]
        public string JeTouLong { get; set; } = "";

        /// <summary>How far a bar of 局部放样 runs past a parallel boundary, a formula of the gap d.</summary>
        [Category("局部放样"), DisplayName("伸入长度")]
        public string InSeat { get; set; } = "d";

        /// <summary>The covers taken off the start and the end of a bar.</summary>
        public void GetBaohu(ref int s, ref int e)
        {
            s = SBaoHu;
            e = EBaoHu;
        }
    }
}
