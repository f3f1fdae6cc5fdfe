/*
 * Holds the drawing settings of a dimension line (text height, arrow style and size, offsets, line
 * lengths, colors), writes and reads them to a SnowFile in a fixed order, and compares two
 * settings field by field in Alike.
 */
using System.Drawing;

namespace Snow
{
	/// <summary>
	/// Тип размерной линии.
	/// </summary>
	public class DimType
    {
		public double TextHeight;				//Высота текста
		public int ArrowType;					//Тип стрелки
		public int ArrowSize;					//Размер стрелки   
        public double StartOff;					//стартовый офсет
        public double TextOff;					//Смещение текста
        public int BorderLen;					//Длина перелетов
        public int LineLen;						//Длина линии
        public double Xz;						//Межстрочный интервал   
        public Color ArrowColor;				//Цвет стрелки и линии
        public Color TextColor;					//Цвет текста
        public double Proportion;			//Пропорции		
        /// <summary>
        /// Shared instance from the parameterless constructor; its fields are public and writable,
        /// so a change through this reference is seen by every user of Default.
        /// </summary>
        public static readonly DimType Default=new DimType();	//Тип по умолчанию

        /// <summary>
        /// Sets the three given values and fixed defaults for the rest; unlike the parameterless
        /// constructor, both colors are black here.
        /// </summary>
        public DimType(int arrowType, int arrowSize, double textHeight)
        {
            this.TextHeight=textHeight;
            this.ArrowType=arrowType;
            this.ArrowSize=arrowSize;
            this.StartOff = 100;
            this.TextOff = 30;
            this.BorderLen = 100;
            this.LineLen = 100;
            this.Xz = 0.7;
            Color arrowColor = Color.Black;
            this.ArrowColor = arrowColor;
            Color textColor = Color.Black;
            this.TextColor=textColor;
            this.Proportion=1.0;
        }

        public DimType()
        {
            this.TextHeight = 200;
            this.ArrowType = 0;
            this.ArrowSize = 50;
            this.StartOff = 100;
            this.TextOff = 30;
            this.BorderLen = 100;
            this.LineLen = 100;
            this.Xz = 0.7;
            // default(Color) is the empty color, not black, so Alike reports an instance from the
            // other constructor as different even when every number matches.
            this.ArrowColor = default(Color);
            this.TextColor = default(Color);
            this.Proportion = 1.0;
        }

        public void WriteFiele(SnowFile f)
        {
            // A leading Int16 of 0 is written first; the order below must match ReadFiele exactly,
            // because values are read back by position.
            f.WriteInt16(0);
            f.WriteDouble(TextHeight);
            f.WriteDouble(StartOff);
            f.WriteDouble(TextOff);
            f.WriteDouble(Xz);            
            f.WriteDouble(Proportion);
            f.WriteInt32(ArrowType);            
            f.WriteInt32(ArrowSize);
            f.WriteInt32(BorderLen);
            f.WriteInt32(LineLen);
            f.WriteColor(ArrowColor);
            f.WriteColor(TextColor);
        }

        public void ReadFiele(SnowFile f)
        {
            // Consumes the Int16 written first so the doubles are read from the right position, in
            // the same order WriteFiele writes them.
            f.ReadInt16();
            TextHeight = f.ReadDouble();
            StartOff = f.ReadDouble();
            TextOff = f.ReadDouble();
            Xz = f.ReadDouble();            
            Proportion = f.ReadDouble();
            ArrowType = f.ReadInt32();            
            ArrowSize = f.ReadInt32();            
            BorderLen = f.ReadInt32();            
            LineLen = f.ReadInt32();
            Color arrowColor = f.ReadColor();
            ArrowColor = arrowColor;
            Color textColor = f.ReadColor();
            TextColor = textColor;            
        }

        public bool Alike(DimType b)
        {
            // Null gives false; the rest is exact equality, including of doubles, so values that
            // differ only by rounding count as different.
            if (b == null) return false;
            return (this.TextHeight == b.TextHeight &&
            this.ArrowType == b.ArrowType &&
            this.ArrowSize == b.ArrowSize &&
            this.StartOff == b.StartOff &&
            this.TextOff==b.TextOff &&
            this.BorderLen == b.BorderLen &&
            this.LineLen == b.LineLen &&
            this.Xz == b.Xz &&
            this.ArrowColor == b.ArrowColor &&
            this.TextColor == b.TextColor &&
            this.Proportion == b.Proportion);
        }
    }
}
