using System.Drawing;
using System.Windows.Forms;

namespace DataTables
{
    /// <summary>A settings page that shows a fixed text.</summary>
    public class TextPageForm : Form
    {
        public TextPageForm(string title, string text)
        {
            Text = title;
            Size = new Size(420, 320);
            Controls.Add(new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, Text = text });
        }
    }

    /// <summary>The grade symbols the lists use.</summary>
    public class SymbolExplainForm : TextPageForm
    {
        public SymbolExplainForm() : base("钢筋符号解释",
            "A (Φ)  HPB300 热轧光圆钢筋\r\nB      HRB335 热轧带肋钢筋\r\nC      HRB400 热轧带肋钢筋\r\nD      HRB500 热轧带肋钢筋\r\nL      冷轧带肋钢筋") { }
    }

    /// <summary>The steel content of concrete: weight per cubic metre from the per-diameter unit weights.</summary>
    public class ContentsForm : TextPageForm
    {
        public ContentsForm() : base("砼含钢量", "含钢量 (kg/m³) = 钢筋总重 (kg) ÷ 混凝土体积 (m³)\r\n钢筋重量 = 长度 (m) × 根数 × 单位重量 (kg/m)") { }
    }

    /// <summary>The processing unit prices per diameter, edited in the settings' per-diameter table.</summary>
    public class JiaGongDanJia : TextPageForm
    {
        public JiaGongDanJia() : base("加工单价", "加工单价按直径填写在“统计”页的表格中。") { }
    }
}
