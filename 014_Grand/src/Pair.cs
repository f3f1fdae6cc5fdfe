using System;

namespace Grand
{
    /// <summary>
    /// 配对，包含2个相同或不同类型的数据
    /// </summary>
    /// <typeparam name="T1"></typeparam>
    /// <typeparam name="T2"></typeparam>
    public class Pair<T1, T2>
    {
        T1 mValue1;
        T2 mValue2;

        /// <summary>
        /// 初始化泛型的<see cref="T:Grand.Pair&lt;T1,T2&gt;"/> class.
        /// </summary>
        /// <param name="first">First.</param>
        /// <param name="second">Second.</param>
        public Pair(T1 first, T2 second)
        {
            mValue1 = first;
            mValue2 = second;
        }

        /// <summary>
        /// 获取或设置第一个值
        /// </summary>
        /// <value>The first.</value>
        public T1 First
        {
            get
            {
                return mValue1;
            }
            set
            {
                mValue1 = value;
            }
        }

        /// <summary>
        /// 获取或设置一个值
        /// </summary>
        /// <value>The second.</value>
        public T2 Second
        {
            get
            {
                return mValue2;
            }
            set
            {
                mValue2 = value;
            }
        }

        /// <summary>
        /// 确定指定对象是否等于当前对象。
        /// </summary>
        /// <param name="obj">要与当前对象进行比较的对象。</param>
        /// <returns>如果指定的对象等于当前对象，则为true，否则为false。</returns>
        public override bool Equals(object obj)
        {
            if (obj is Pair<T1, T2>)
            {
                Pair<T1, T2> v = (Pair<T1, T2>)obj;
                // Uses the Equals of each stored value, so two pairs are equal only when both
                // members are equal.
                return object.Equals(mValue1, v.mValue1) && object.Equals(mValue2, v.mValue2);
            }
            return false;
        }

        /// <summary>
        ///  用作特定类型的哈希函数。
        /// </summary>
        /// <returns>当前 System.Object的哈希代码。</returns>
        public override int GetHashCode()
        {
            // XOR gives (a, b) and (b, a) the same hash, and a pair with two equal values hashes
            // to 0.
            return (mValue1 == null ? 0 : mValue1.GetHashCode())^ (mValue2 == null ? 0 : mValue2.GetHashCode());
        }
    }

    /// <summary>
    /// 配对，包含2个相同类型的数据
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class Pair<T>
    {
        T mValue1;
        T mValue2;

        /// <summary>
        /// 初始化泛型的<see cref="T:Grand.Pair&lt;T&gt;"/> class.
        /// </summary>
        /// <param name="first">First.</param>
        /// <param name="second">Second.</param>
        public Pair(T first, T second)
        {
            mValue1 = first;
            mValue2 = second;
        }

        /// <summary>
        /// 获取或设置第一个值
        /// </summary>
        /// <value>The first.</value>
        public T First
        {
            get
            {
                return mValue1;
            }
            set
            {
                mValue1 = value;
            }
        }

        /// <summary>
        /// 获取或设置一个值
        /// </summary>
        /// <value>The second.</value>
        public T Second
        {
            get
            {
                return mValue2;
            }
            set
            {
                mValue2 = value;
            }
        }


        /// <summary>
        /// 确定指定对象是否等于当前对象。
        /// </summary>
        /// <param name="obj">要与当前对象进行比较的对象。</param>
        /// <returns>如果指定的对象等于当前对象，则为true，否则为false。</returns>
        public override bool Equals(object obj)
        {
            if (obj is Pair<T>)
            {
                Pair<T> v = (Pair<T>)obj;
                // Uses the Equals of each stored value, so two pairs are equal only when both
                // members are equal.
                return object.Equals(mValue1, v.mValue1) && object.Equals(mValue2, v.mValue2);
            }
            return false;
        }

        /// <summary>
        ///  用作特定类型的哈希函数。
        /// </summary>
        /// <returns>当前 System.Object的哈希代码。</returns>
        public override int GetHashCode()
        {
            // XOR gives (a, b) and (b, a) the same hash, and a pair with two equal values hashes
            // to 0.
            return (mValue1 == null ? 0 : mValue1.GetHashCode())^(mValue2 == null ? 0 : mValue2.GetHashCode());
        }
    }
}
