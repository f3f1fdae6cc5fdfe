// Stand-in for the DWG/DXF library's table records (see stubs/WW.Cad/src/IO.cs).
using WW.Cad.Model.Entities;

namespace WW.Cad.Model.Tables
{
    public class DxfLayer
    {
        public string Name;
        public EntityColor Color = EntityColors.White;
        public DxfLayer(string name) { Name = name; }
    }

    public class DxfTextStyle
    {
        public string Name;
        public string FontFilename;
        public string BigFontFilename = "";
        public DxfTextStyle(string name, string font) { Name = name; FontFilename = font ?? ""; }
    }

    /// <summary>The dimension variables Snow's dimension types carry, with DXF's defaults.</summary>
    public class DxfDimensionStyle
    {
        public string Name = "STANDARD";
        public double ExtensionLineOffset = 0.625;   // DIMEXO
        public double LinearScaleFactor = 1;         // DIMLFAC
        public double ArrowSize = 2.5;               // DIMASZ
        public double ExtensionLineExtension = 1.25; // DIMEXE
        public double DimensionLineExtension;        // DIMDLE
        public DxfTextStyle TextStyle;               // DIMTXSTY
        public double TextHeight = 2.5;              // DIMTXT
        public double DimensionLineGap = 0.625;      // DIMGAP

        public DxfDimensionStyle(DxfModel model) { }
    }
}
