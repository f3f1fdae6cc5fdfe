/*
 * Axis-aligned bounding box over a generic coordinate type T, kept as a low corner (X1, Y1) and a
 * high corner (X2, Y2). The public constructors and both Update overloads keep the box ordered by
 * growing it through Compare, which needs T to implement IComparable. Arithmetic on T runs through
 * the Visual Basic late-bound Operators at run time, and Convert.ChangeType brings most results
 * back to T. Infinity starts inverted so that a first Update collapses it onto real data, and
 * IsEmpty reports any inverted box.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace Earth.Arith
{
    public struct Bound2<T>
    {
        /// <summary>
        /// The public constructors leave X1 &lt;= X2 and Y1 &lt;= Y2. The private constructor,
        /// Infinity and the operators store values as given, so X1 &gt; X2 or Y1 &gt; Y2 can occur,
        /// and IsEmpty treats that box as empty.
        /// </summary>
        T X1;
        T Y1;
        T X2;
        T Y2;

        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 private Bound2(T x1, T y1, T x2, T y2)
        {
            X1 = x1;
            Y1 = y1;
            X2 = x2;
            Y2 = y2;
        }

        /// <summary>
        /// Starts as the single point pts[0] and widens for each later point, so the order of the
        /// list does not matter. The list needs at least one point because pts[0] is read before
        /// Count is checked.
        /// </summary>
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public Bound2(IList<Point2<T>> pts)
        {
            X1 = X2 = pts[0].X;
            Y1 = Y2 = pts[0].Y;
            for (int i = 1; i < pts.Count; i++)
            {
                Update(pts[i]);
            }
        }

        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public Bound2(Point2<T> pt1, Point2<T> pt2)
        {
            X1 = X2 = pt1.X;
            Y1 = Y2 = pt1.Y;
            Update(pt2);
        }

        /// <summary>
        /// Reads public MaxValue and MinValue fields of T by reflection, as the built-in numeric
        /// types have, and builds the inverted box (Max, Max, Min, Min). The first Update with a
        /// point then sets all four sides to that point's coordinates. If T lacks either field,
        /// every side is default(T), which is a zero-size box at the origin for numeric types.
        /// </summary>
        public static Bound2<T> Infinity
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get
            {
                T first;
                T second;
                first = default(T);
                second = default(T);
                var maxValField = typeof(T).GetField("MaxValue");
                var minValField = typeof(T).GetField("MinValue");
                if (maxValField != null && minValField != null)
                {
                    var maxVal = maxValField.GetValue(null);
                    var minVal = minValField.GetValue(null);
                    first = (T)Convert.ChangeType(maxVal, typeof(T));
                    second = (T)Convert.ChangeType(minVal, typeof(T));
                }
                return new Bound2<T>(first, first, second, second);
            }
        }

                            /// <summary>
                            /// The as-cast yields null when T does not implement the non-generic
                            /// IComparable, and CompareTo then throws NullReferenceException.
                            /// </summary>
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
int Compare(T a, T b)
        {
            return ((object)a as IComparable).CompareTo(b);
        }

                            /// <summary>
                            /// Moves a side only when the point lies beyond it, so the box never
                            /// shrinks and an inside point changes nothing.
                            /// </summary>
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public void Update(Point2<T> pt)
        {
            if (Compare(X1, pt.X) == 1)
            {
                X1 = pt.X;
            }
            if (Compare(X2, pt.X) == -1)
            {
                X2 = pt.X;
            }
            if (Compare(Y1, pt.Y) == 1)
            {
                Y1 = pt.Y;
            }
            if (Compare(Y2, pt.Y) == -1)
            {
                Y2 = pt.Y;
            }
        }

                            /// <summary>
                            /// Produces the union of both boxes. Merging the Infinity box changes
                            /// nothing, because its MaxValue low corner and MinValue high corner
                            /// never extend a side.
                            /// </summary>
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public void Update(Bound2<T> box)
        {
            if (Compare(X1, box.X1) == 1)
            {
                X1 = box.X1;
            }
            if (Compare(X2, box.X2) == -1)
            {
                X2 = box.X2;
            }
            if (Compare(Y1, box.Y1) == 1)
            {
                Y1 = box.Y1;
            }
            if (Compare(Y2, box.Y2) == -1)
            {
                Y2 = box.Y2;
            }
        }

        public T Left
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return X1; }
        }

        public T Bottom
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return Y1; }
        }

        public T Right
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return X2; }
        }

        public T Top
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return Y2; }
        }

        public T Width
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get {
                var ret = Operators.SubtractObject(X2, X1);
                return (T)Convert.ChangeType(ret, typeof(T));
            }
        }

        public T Height
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get {
                var ret = Operators.SubtractObject(Y2, Y1);
                return (T)Convert.ChangeType(ret, typeof(T));
            }
        }

        public Point2<T> LBPoint
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return new Point2<T>(X1, Y1); }
        }

        public Point2<T> LTPoint
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return new Point2<T>(X1, Y2); }
        }

        public Point2<T> RBPoint
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return new Point2<T>(X2, Y1); }
        }

        public Point2<T> RTPoint
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return new Point2<T>(X2, Y2); }
        }

        /// <summary>
        /// Wraps i into the range 0 to 3 and returns the corners counterclockwise from LBPoint: 0
        /// is LB, 1 is RB, 2 is RT and 3 is LT. For example, i = 5 gives RB and i = -1 gives LT.
        /// </summary>
        public Point2<T> this[int i]
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get
            {
                while (i > 3) i -= 4;
                while (i < 0) i += 4;
                T x = (i == 0 || i == 3) ? X1 : X2;
                T y = (i >= 2) ? Y2 : Y1;
                return new Point2<T>(x, y);
            }
        }

        /// <summary>
        /// Late-bound division is floating-point even for integral T, so the half-width can be
        /// fractional before it is converted back to T. For int with Left 1 and Right 6, the result
        /// is 1 + 5/2 = 3.5, which ChangeType rounds half to even, giving 4.
        /// </summary>
        public Point2<T> CPoint
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get
            {
                var x = Operators.AddObject(X1, Operators.DivideObject(Width, 2));
                var y = Operators.AddObject(Y1, Operators.DivideObject(Height, 2));
                return new Point2<T>((T)Convert.ChangeType(x, typeof(T)), (T)Convert.ChangeType(y, typeof(T)));
            }
        }

        /// <summary>
        /// Only an inverted side makes a box empty. A box of zero width or height, such as one
        /// built from a single point, is not empty.
        /// </summary>
        public bool IsEmpty
        {
                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
get { return (Compare(X1, X2) == 1 || Compare(Y1, Y2) == 1); }
        }

                    [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public static Bound2<T> operator +(Bound2<T> p, Vector2<T> v)
        {
            T x1 = (T)Operators.AddObject(p.X1, v.X);
            T y1 = (T)Operators.AddObject(p.Y1, v.Y);
            T x2 = (T)Operators.AddObject(p.X2, v.X);
            T y2 = (T)Operators.AddObject(p.Y2, v.Y);
            return new Bound2<T>(x1, y1, x2, y2);
        }
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
 public static Bound2<T> operator -(Bound2<T> p, Vector2<T> v)
        {
            T x1 = (T)Operators.SubtractObject(p.X1, v.X);
            T y1 = (T)Operators.SubtractObject(p.Y1, v.Y);
            T x2 = (T)Operators.SubtractObject(p.X2, v.X);
            T y2 = (T)Operators.SubtractObject(p.Y2, v.Y);
            return new Bound2<T>(x1, y1, x2, y2);
        }

        /// <summary>
        /// Scales about the origin rather than about the box centre, and rounds back to T. For int,
        /// a side at 3 scaled by 0.5 gives 1.5, which is stored as 2. A negative factor reverses
        /// the sides and leaves an empty box.
        /// </summary>
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public static Bound2<T> operator *(Bound2<T> p, double z)
        {
            T x1 = (T)Convert.ChangeType(Operators.MultiplyObject(p.X1, z), typeof(T));
            T y1 = (T)Convert.ChangeType(Operators.MultiplyObject(p.Y1, z), typeof(T));
            T x2 = (T)Convert.ChangeType(Operators.MultiplyObject(p.X2, z), typeof(T));
            T y2 = (T)Convert.ChangeType(Operators.MultiplyObject(p.Y2, z), typeof(T));
            return new Bound2<T>(x1, y1, x2, y2);
        }

        /// <summary>
        /// Moves each side outward by the given lengths, or inward when they are negative. An empty
        /// box returns new Bound2&lt;T&gt;(), whose sides are all default(T); for numeric T that is
        /// a zero-size box at the origin, which IsEmpty does not report.
        /// </summary>
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public Bound2<T> Expand(T xlen, T ylen)
        {
            if (IsEmpty)
                return new Bound2<T>();
            T x1 = (T)Operators.SubtractObject(X1, xlen);
            T y1 = (T)Operators.SubtractObject(Y1, ylen);
            T x2 = (T)Operators.AddObject(X2, xlen);
            T y2 = (T)Operators.AddObject(Y2, ylen);
            return new Bound2<T>(x1, y1, x2, y2);
        }

                            [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
public bool Contains(Point2<T> pt)
        {
            if (IsEmpty)
                return false;
            return ((bool)Operators.CompareObjectGreaterEqual(pt.X, X1, true) && (bool)Operators.CompareObjectLessEqual(pt.X, X2, true)) && ((bool)Operators.CompareObjectGreaterEqual(pt.Y, Y1, true) && (bool)Operators.CompareObjectLessEqual(pt.Y, Y2, true));
        }
    }
}
