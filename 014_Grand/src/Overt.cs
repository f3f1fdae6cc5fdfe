/*
 * Static helpers for angle conversion, sign tests, duplicate removal, growing and shrinking
 * arrays, merging related items, rounding to multiples, in-place insertion sort, and reading or
 * writing non-public fields by name. The array helpers take the array by ref and replace it with a
 * new array of the new length. Callers pass comparison, hashing and merge rules as delegates, so
 * each helper works on any item type.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using System.Reflection;

namespace Grand
{
    /// <summary>
    /// 常用的类型转换等工具函数 <see cref="T:Grand.Overt"/> class.
    /// </summary>
	public static class Overt
	{
        #region old

        /// <summary>
        /// Radians to degrees, e.g. π/2 gives 90; TOHU is the inverse.
        /// </summary>
        public static float TODU(float angle)
        {
            return angle * (180/(float)Math.PI);
        }

        public static float TOHU(float angle)
        {
            return angle * ((float)Math.PI/ 180);
        }

		///<summary>
		///Swap是一个简单的内部方法，它能相互交换两个值,同时保持这两个值的气引用的有效性
		///</summary>
        public static void Swap<T>(ref T a,ref T b)
        {
            T v=a;
            a=b;
            b=v;
        }

        ///<summary>
        ///1为大于w，-1为小于-w，0为在[-w,w]内
        ///取0时，存在精度问题
        ///</summary>
        static public int ThreeState(double a, double w = 0d)
        {
            // w is a tolerance: with w = 0.01, 0.005 gives 0, 0.02 gives 1 and -0.02 gives -1.
            if (a >= -w && a <= w)
                return 0;
            return a > 0 ? 1 : -1;
        }

        public static List<T> Distinct<T>(IList<T> pts, Func<T, T, bool> F)
        {
            if (pts == null || F == null)
            {
                throw new ArgumentNullException("参数不能为null");
            }
            //不考虑节点数过大的情况
            List<T> nts = new List<T>(pts.Count);
            // Each item is compared with every later one, O(n²); an item is kept only if no later
            // item matches, so from each group of duplicates the last one survives in its place.
            // Example: [a, b, a2] with a matching a2 gives [b, a2].
            for (int i = 0; i < pts.Count; ++i)
            {
                T p = pts[i];
                bool isUnique = true;
                for (int j = i + 1; j < pts.Count; ++j)
                {
                    if (F(p, pts[j]))
                    {
                        isUnique = false;
                        break;
                    }
                }
                if (isUnique)//如果没有重复
                {
                    nts.Add(p);
                }
            }
            return nts;
        }

        public static List<T> Distinct<T>(IList<T> pts, Func<T, T, bool> F, Func<T, int> hashCode)
        {
            if (pts == null || F == null || hashCode == null)
            {
                throw new ArgumentNullException("参数不能为null");
            }
            T[] arr = pts.ToArray();
            // Sorting by hashCode brings items with equal hashes together; Array.Sort is not
            // stable, and the result comes out in hash order rather than input order.
            Array.Sort(arr, (a, b) => hashCode(a).CompareTo(hashCode(b)));

            //不考虑节点数过大的情况
            List<T> nts = new List<T>(pts.Count);
            if (arr.Length > 0)
            {
                T t = arr[0];
                nts.Add(t);//第一个一定非重复节点

                // Each item is compared only with the last kept one, so a duplicate is dropped
                // only when it lands right after a matching kept item in the sorted order.
                for (int i = 1; i < arr.Length; ++i)
                {
                    if (!F(t, arr[i]))
                    {
                        t = arr[i];
                        nts.Add(t);
                    }
                }
            }

            return nts;
        }
        
        ///<summary>
        /// 往数组最前面添加一个元素,如果数据为null，继续添加
       ///</summary> 
        public static void ArrayFistAdd<T>(ref T[] arr, T value)
        {
            // A null array becomes a one-element array holding value.
            if (arr == null)
                arr = new T[] { value };
            else
            {
                T[] buff = new T[arr.Length + 1];
                buff[0] = value;
                for (int i = 0; i < arr.Length; ++i)
                {
                    buff[i + 1] = arr[i];
                }
                arr = buff;
            }
        }

        ///<summary>
        /// 往数组最后添加一个元素
       ///</summary> 
        public static void ArrayLastAdd<T>(ref T[] arr, T value)
        {
            if (arr == null)
                arr = new T[] { value };
            else
            {
                T[] buff = new T[arr.Length + 1];
                for (int i = 0; i < arr.Length; ++i)
                {
                    buff[i] = arr[i];
                }
                buff[arr.Length] = value;
                arr = buff;
            }
        }

        ///<summary>
        /// 往数组的h处添加一个元素
       ///</summary> 
        /// <param name="h">值范围为[0.len]</param>
        public static void ArrayInsertAdd<T>(ref T[] arr, int h, T value)
        {
            if (arr == null)
                arr = new T[] { value };
            else
            {
                // h is clamped: any h at or beyond Length appends and any h at or below 0
                // prepends. Example: [a, b, c] with h = 1 gives [a, v, b, c].
                if (h >= arr.Length)
                    ArrayLastAdd(ref arr, value);
                else if (h <= 0)
                    ArrayFistAdd(ref arr, value);
                else
                {
                    T[] buff = new T[arr.Length + 1];
                    for (int i = 0; i < h; ++i)
                    {
                        buff[i] = arr[i];
                    }
                    buff[h] = value;
                    for (int i = h, j = h + 1; i < arr.Length; ++i)
                    {
                        buff[j++] = arr[i];
                    }
                    arr = buff;
                }
            }
        }

        ///<summary>
        ///删除数组的n个元素
        ///</summary>
        /// 
        public static void ArrayRemoveAt<T>(ref T[] arr, int n)
        {
            // An out-of-range n leaves the array unchanged; a null array throws
            // NullReferenceException here, since Length is read first.
            if (n<0 || n>=arr.Length)
                return ;
            // Removing the only element leaves an empty array, not null.
            if (arr.Length == 1)
                arr = new T[0];
            else
            {
                T[] buff = new T[arr.Length - 1];
                for (int i = 0; i < n; ++i)
                {
                    buff[i] = arr[i];
                }
                for (int i = n + 1; i < arr.Length; ++i)
                {
                    buff[i - 1] = arr[i];
                }
                arr = buff;
            }
        }
        #endregion


        #region 根据相依关系合并
        ///<summary>
        /// 为每一个元素指定相依关系，如果该元素与其他元素存在相依关系，则将这两个元素键合并
        /// 如果输入为null或空，则返回null
       ///</summary> 
        ///<param name="Fa">Fa为相依关系列举器，即如果a是b的相依项</param>
       ///<param name="Fb">Fb为合并行为列举器，即当a是b的相依项时的合并行为</param>
        public static List<T> Merge<T>(IList<T> list, Func<T, T, bool> Fa, Func<T, T, T> Fb)
        {
            // Null or empty input returns null rather than an empty list.
            if (list == null || list.Count == 0)
                return null;

            LinkedList<T> ts = new LinkedList<T>();

            // Each new item is checked against the items already kept. On a match the two are
            // merged with Fb, the old one is removed, and the scan restarts from the first node,
            // because the merged item may now relate to items passed over earlier. The final
            // merged item is appended at the end.
            Action<T> AddPoint = e =>
            {
                //遍历已分析项目
                LinkedListNode<T> node = ts.First;
                while (node != null)
                {
                    //计算相依关系
                    if (Fa(e,node.Value))
                    {
                        //执行合并行为
                        e = Fb(e, node.Value);
                        ts.Remove(node);
                        node = ts.First;
                    }
                    else
                        node = node.Next;
                }
                //添加一个非相依项
                ts.AddLast(e);
            };

            for (int i = 0; i < list.Count; ++i)
            {
                AddPoint(list[i]);
            }
            // Result order follows when each merged group was last extended, not the input order.
            return ts.ToList();           
        }
        #endregion

        
        #region Extend other function
        /// <summary>
        /// 将某个整数近似到指定的倍数的整数
        /// Round(13,5)=15  Round(165,10)=170
        /// </summary>
        /// <param name="v">输入值</param>
        /// <param name="rv">取值串</param>
        /// <param name="f">近似精度</param>
        /// <returns>得到的整数</returns>
        /// 
	    public static int Round(int v,int rv,float f=0.5f)
        {
            // The C# remainder keeps the sign of v. Round(13, 5): r = 3, ret = 10, 3/5 = 0.6 ≥
            // 0.5, so 15. Round(-13, 5): r = -3, ret = -10, so -15. Round(12, 5) gives 10. rv = 0
            // throws DivideByZeroException.
            int r = v % rv;
    	    int ret = v-r;
		    if (r!=0 && Math.Abs((float)r/ rv) >= f )
            {
                if (r < 0)
                {
                    ret -= rv;
                }
                else
                {
                    ret += rv;
                }
            }
            return ret;
       }
        /// <summary>
        /// 将某个整数近似到指定的倍数的整数
        /// Round(13,5)=15  Round(165,10)=170
        /// </summary>
        /// <param name="v">输入值</param>
        /// <param name="rv">取值串</param>
        /// <param name="f">近似精度</param>
        /// <returns>得到的整数</returns>
        /// 
        public static int Round(double v, int rv, float f = 0.5f)
        {
            // The double is truncated toward zero before rounding, so 12.9 becomes 12 and
            // Round(12.9, 5) gives 10.
            return Round((int)v, rv, f);
        }

        /// <summary>
        /// 对IList\数组等实现了IList\<T\>接口的线性列表，通过插入排序法根据指定条件对元素进行排序
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="ps"></param>
        /// <param name="F"></param>
        public static void Sort<T>(IList<T> ps, Func<T, T,bool> F)
        {
            // F(a, b) true means a must move past b: while F holds for the item before v, that
            // item shifts right by one. With F = (x, y) => x > y the list ends ascending, and
            // equal items keep their order whenever F is false for them.
            for (int i = 0; i < ps.Count; ++i)
            {
                T v = ps[i];
                int j = i - 1;
                for (; j >= 0; --j)
                {
                    if (!F(ps[j], v))
                        break;
                    else
                        ps[j + 1] =ps[j];
                }
                ps[j + 1] = v;
            }
        }
        /// <summary>
        /// 获取对象中的字段值
        /// </summary>
        /// <param name="obj">需要获取的对象</param>
        /// <param name="name">字段名</param>
        /// <returns>获取到的值,获取失败时返回null</returns>
        public static object GetValue(object obj, string name)
        {
            Type t = obj.GetType();
            // Only non-public instance fields are searched, so public fields and private fields of
            // base classes are not found and null is returned. A null obj throws on GetType.
            FieldInfo info = t.GetField(name, BindingFlags.NonPublic | BindingFlags.GetField | BindingFlags.ExactBinding | BindingFlags.Instance);
            if (info == null)
                return null;
            return info.GetValue(obj);
        }
        /// <summary>
        /// 设置对象中的字段值
        /// </summary>
        /// <param name="obj">需要获取的对象</param>
        /// <param name="name">字段名</param>
        /// <param name="value">需修改的字段值</param>
        /// <returns>是否设置成功</returns>
        public static bool SetValue(object obj, string name,object value)
        {
            Type t = obj.GetType();
            // The lookup is the same as in GetValue; when no field is found this returns false and
            // nothing is set.
            FieldInfo info = t.GetField(name, BindingFlags.NonPublic | BindingFlags.GetField | BindingFlags.ExactBinding | BindingFlags.Instance);
            if (info == null)
                return false;
            info.SetValue(obj, value);
            return true;
        }
        #endregion

    }
}
