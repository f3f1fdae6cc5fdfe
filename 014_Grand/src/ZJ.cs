using System;

namespace Grand
{
    /// <summary>
    /// 折介
    /// </summary>
    public struct ZJ : IFileObject
    {
        /// <summary>
        /// 低7位为整数部分，最高位表示另有半介
        /// </summary>
        internal byte V;

        private ZJ(int v)
        {
            // Only the low 7 bits are kept, so 130 becomes 2 and -1 becomes 127. The half flag is
            // always cleared.
            V = (byte)(v & 127);
        }

        private ZJ(float v)
        {
            // Truncates toward zero, and any positive fraction sets the half flag, so 7.2 and 7.9
            // both become 7.5.
            double t = Math.Truncate(v);
            V = (byte)((int)t & 127);
            if (v - t > 0)
            {
                V = (byte)(V | 128);
            }
        }

        /// <summary>
        /// 整数部分
        /// </summary>
        public int ToInt32()
        {
            return V & 127;
        }

        /// <summary>
        /// 含半介的数值
        /// </summary>
        public float ToSingle()
        {
            // The half flag adds 0.5: byte 135 gives 7.5.
            float f = V & 127;
            if ((V & 128) > 0)
            {
                f = f + 0.5f;
            }
            return f;
        }

        /// <summary>
        /// 文字，如"7"或"7.5"
        /// </summary>
        public override string ToString()
        {
            int i = V & 127;
            if ((V & 128) > 0)
            {
                return i + ".5";
            }
            return i.ToString();
        }

        /// <summary>
        /// 是否为零
        /// </summary>
        public bool IsZero
        {
            get
            {
                return V == 0;
            }
        }

        #region 转换
        /// <summary>
        /// int to ZJ
        /// </summary>
        public static implicit operator ZJ(int v)
        {
            return new ZJ(v);
        }

        /// <summary>
        /// float to ZJ
        /// </summary>
        public static implicit operator ZJ(float v)
        {
            return new ZJ(v);
        }

        /// <summary>
        /// ZJ to int
        /// </summary>
        public static implicit operator int(ZJ v)
        {
            return v.ToInt32();
        }

        /// <summary>
        /// ZJ to float
        /// </summary>
        public static explicit operator float(ZJ v)
        {
            return v.ToSingle();
        }

        /// <summary>
        /// string to ZJ, read as a number: "7.5" gives 7.5
        /// </summary>
        public static explicit operator ZJ(string v)
        {
            return new ZJ((float)Text.Val(v));
        }

        /// <summary>
        /// ZJ to string
        /// </summary>
        public static explicit operator string(ZJ v)
        {
            return v.ToString();
        }
        #endregion

        #region 比较
        /// <summary>
        /// 大于
        /// </summary>
        public static bool operator >(ZJ z1, int z2)
        {
            // Comparisons with an int use only the integer part, so 7.5 > 7 is false.
            return z1.ToInt32() > z2;
        }

        /// <summary>
        /// 小于
        /// </summary>
        public static bool operator <(ZJ z1, int z2)
        {
            return z1.ToInt32() < z2;
        }

        /// <summary>
        /// 大于
        /// </summary>
        public static bool operator >(ZJ z1, float z2)
        {
            return z1.ToSingle() > z2;
        }

        /// <summary>
        /// 小于
        /// </summary>
        public static bool operator <(ZJ z1, float z2)
        {
            return z1.ToSingle() < z2;
        }

        /// <summary>
        /// ==号
        /// </summary>
        public static bool operator ==(ZJ z1, ZJ z2)
        {
            return z1.V == z2.V;
        }

        /// <summary>
        /// !=号
        /// </summary>
        public static bool operator !=(ZJ z1, ZJ z2)
        {
            return z1.V != z2.V;
        }

        /// <summary>
        /// ==号
        /// </summary>
        public static bool operator ==(ZJ z1, int z2)
        {
            // 7.5 == 7 is true here, but 7.5 == 7f is false.
            return z1.ToInt32() == z2;
        }

        /// <summary>
        /// !=号
        /// </summary>
        public static bool operator !=(ZJ z1, int z2)
        {
            return z1.ToInt32() != z2;
        }

        /// <summary>
        /// ==号
        /// </summary>
        public static bool operator ==(ZJ z1, float z2)
        {
            return z1.ToSingle() == z2;
        }

        /// <summary>
        /// !=号
        /// </summary>
        public static bool operator !=(ZJ z1, float z2)
        {
            return z1.ToSingle() != z2;
        }

        /// <summary>
        /// Equals
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is int)
            {
                // An int is first converted to ZJ and then compared byte for byte. Equals(7) on
                // 7.5 is therefore false, even though == 7 is true.
                ZJ z = (int)obj;
                return z == this;
            }
            if (obj is float)
            {
                // A float goes through the float constructor, so Equals(7.2f) on 7.5 is true.
                ZJ z = (float)obj;
                return z == this;
            }
            if (obj is ZJ)
            {
                return (ZJ)obj == this;
            }
            return false;
        }

        /// <summary>
        /// 哈希
        /// </summary>
        public override int GetHashCode()
        {
            return V.GetHashCode();
        }
        #endregion

        #region 乘法
        /// <summary>
        /// 乘法
        /// </summary>
        public static double operator *(ZJ z1, double v)
        {
            // The half is ignored: 7.5 * 2.0 gives 14.
            return v * z1.ToInt32();
        }

        /// <summary>
        /// 乘法
        /// </summary>
        public static double operator *(ZJ z1, int v)
        {
            return v * z1.ToInt32();
        }

        /// <summary>
        /// 乘法
        /// </summary>
        public static double operator *(ZJ z1, ZJ z2)
        {
            return z1.ToInt32() * z2.ToInt32();
        }
        #endregion

        #region IFileObject成员
        /// <summary>
        /// Write to SerializationWriter
        /// </summary>
        public void Write(IWriteObject f)
        {
            // One byte holds both the integer part and the half flag.
            f.WriteByte(V);
        }
        /// <summary>
        /// Read from SerializationReader
        /// </summary>
        public void Read(IReadObject f)
        {
            V = (byte)f.ReadByte();
        }
        /// <summary>
        /// Write to an object that implements IWriteObject
        /// </summary>
        public void Write(object f)
        {
            Write((IWriteObject)f);
        }
        /// <summary>
        /// Read from an object that implements IReadObject
        /// </summary>
        public static ZJ Read(object f)
        {
            ZJ z = new ZJ();
            z.Read((IReadObject)f);
            return z;
        }
        #endregion

        /// <summary>
        /// 按角度取扣减值
        /// </summary>
        /// <param name="angle">角度</param>
        public static float Koujian(int angle)
        {
            // The sign is ignored, so -90 and 90 both give -2.
            if (angle < 0)
            {
                angle = -angle;
            }
            // Below 25 there is no deduction. 25-39 gives -0.35, 40-54 gives -0.5 and 55-79 gives
            // -0.85.
            if (angle < 25)
            {
                return 0f;
            }
            if (angle < 40)
            {
                return -0.35f;
            }
            if (angle < 55)
            {
                return -0.5f;
            }
            if (angle < 80)
            {
                return -0.85f;
            }
            // The result changes sign at 100. 80-99 gives -2, 100-119 gives 2, 120-139 gives 3,
            // and 140 or more gives 4.
            if (angle < 100)
            {
                return -2f;
            }
            if (angle < 120)
            {
                return 2f;
            }
            if (angle < 140)
            {
                return 3f;
            }
            return 4f;
        }

        #region Regex文字
        /// <summary>
        /// 含有小数的
        /// </summary>
        public static readonly string Exp = @"\d{1,2}(\.\d)?";
        /// <summary>
        /// 只含有整数的
        /// </summary>
        public static readonly string Exp2 = @"\d{1,2}";
        #endregion
    }
}
