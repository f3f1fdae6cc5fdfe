/*
 * OLine caches a segment's direction, normal and length as floats. Points can then be expressed in
 * the segment's own frame, along it from the start and across it, and tested against a margin box
 * around it. VectorfConverter builds a Vectorf from text.
 */
using System.ComponentModel;

namespace Grand
{
    public struct OLine
    {
        public OLine(Pointf sp, Pointf ep)
        {
            mStart = sp;
            mEnd = ep;
            // mNormal briefly holds the raw ep − sp. Its product with the direction from Normal()
            // becomes mLength, and then mNormal is overwritten with mVector.R90.
            mNormal = ep - sp;
            mVector = mNormal.Normal();
            mLength = mVector * mNormal;
            mNormal = mVector.R90;
        }
        // 线段长度
        public float Length
        {
            get { return mLength; }
        }
        // 线段端点
        public Pointf Start
        {
            get { return mStart; }
        }
        public Pointf End
        {
            get { return mEnd; }
        }

        Vectorf Vector { get { return mVector; } }
        Vectorf Normal { get { return mNormal; } }

        // 求坐标点到线段起点的距离
        public float Sorts(Pointf pt)
        {
            return mVector * (pt - mStart);
        }

        // 求坐标点到线段的垂直距离
        public float Vertical(Pointf pt)
        {
            return mNormal * (pt - mStart);
        }

        // 判断坐标点是否在线段附近
        public Vectorf? Contains(Pointf pt, float left, float right, float top, float bottom)
        {
            var vec = pt - mStart;

            var x = mVector * vec;
            // x is the position along the segment and is accepted from −left to Length + right;
            // for example, Length 10 with margins of 1 accepts 11 but not 11.5.
            if (x < -left || x > mLength + right)
                return null;

            // y is the offset across the segment, accepted from −bottom to top; the returned
            // vector holds the point in this local frame.
            var y = mNormal * vec;
            if (y < -bottom || y > top)
                return null;

            return new Vectorf(x, y);
        }

        #region private member
        private Pointf mStart;
        private Pointf mEnd;
        private Vectorf mVector;
        private Vectorf mNormal;
        private float mLength;
        #endregion
    }

    /// <summary>
    /// 向量数据类型转换器
    /// </summary>
    public class VectorfConverter : TypeConverter
    {
        public VectorfConverter()
        { }

        // Overrides the ConvertFrom method of TypeConverter.
        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            if (value is string)
            {
                // The first two numbers parsed from the string become X and Y; anything else,
                // including values that are not strings, yields (0, 0).
                var t = Text.ToArray<double>((string)value);
                if (t.Count > 1)
                    return new Vectorf(t[0], t[1]);
            }
            return new Vectorf(0, 0);
        }
    }
}
