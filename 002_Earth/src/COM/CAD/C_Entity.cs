/*
 * Wraps a late-bound CAD entity object so callers can read and change its geometry, text and color
 * through typed .NET members. Most members fetch a member name from
 * ProtectedResources.DecodeString and pass it, with any arguments, to the LateGet, LateSet,
 * LateCall or GetObject helpers inherited from C_Object. Those helpers act on the object the
 * constructor stores in CadObj. Results come back as object and are turned into doubles, strings,
 * Point3D or Point2d values. The owning C_Document is used for layer-based color and for the two
 * dimension queries, which send a command to the document and then read the answer from a document
 * variable. Entities produced by Explode share that same document.
 */
namespace Earth.COM.CAD
{
    using Grand;
    using Earth.Arith;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using Lorvinia;
    using System;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// Only the constructor sets CadObj, and it is internal, so instances come from code in this
    /// assembly, such as Explode.
    /// </summary>
    public class C_Entity : C_Object
    {
        // Fields
        private C_Document _Document;

        // Methods
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal C_Entity(object c, C_Document doc)
        {
            // The wrapped object is stored in the base class, where every late-bound helper call
            // reads it.
            base.CadObj = c;
            // Keeps doc as given: the Color layer branch, DimPoint and DimRotation dereference it,
            // and Explode hands it to every child entity.
            this._Document = doc;
        }

        // Properties
        public int Alignment
        {
            // Conversions.ToInteger follows Visual Basic conversion rules, so a numeric string or
            // a fractional double is accepted; a fractional value is rounded to the nearest
            // integer with ties going to even, so 2.5 gives 2.
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Conversions.ToInteger(base.LateGet(ProtectedResources.DecodeString(1402), new object[0]));
            }
        }

        public double ArcLength
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (double) base.LateGet(ProtectedResources.DecodeString(2072), new object[0]);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                // Setters of this kind wrap the value in a one-element argument array and decode
                // their own member name, separate from the getter's, before calling LateSet.
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(2094), args);
            }
        }

        public double Area
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (double) base.LateGet(ProtectedResources.DecodeString(3086), new object[0]);
            }
        }

        public Point3D Center
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Expects the late-bound value to be a double array, which the Point3D constructor
                // turns into a point. Center is read with LateGet, whereas StartPoint, EndPoint,
                // InsertionPoint and TextAlignmentPoint use GetObject.
                return new Point3D((double[]) base.LateGet(ProtectedResources.DecodeString(1920), new object[0]));
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                string name = ProtectedResources.DecodeString(1936);
                // The explicit conversion to double[] is applied before the value goes into the
                // argument array, so the wrapped object receives an array rather than a Point3D.
                object[] args = new object[] { (double[]) value };
                base.LateSet(name, args);
            }
        }

        public bool Closed
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Conversions.ToBoolean maps any nonzero number to true and zero to false, and it
                // also parses "True" and "False" strings.
                return Conversions.ToBoolean(base.LateGet(ProtectedResources.DecodeString(1532), new object[0]));
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(1548), args);
            }
        }

        public EntityColor Color
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Reads a color sub-object once, then queries two of its members by late binding.
                // index becomes the ColorMethod of the result, and num2 supplies the value for
                // most branches.
                object cadObj = base.GetObject(ProtectedResources.DecodeString(1822), new object[0]);
                int index = Conversions.ToInteger(NewLateBinding.LateGet(cadObj, null, ProtectedResources.DecodeString(1844), null, null, null, null));
                // num2 is read as a long and narrowed with an (int) cast when it is put into the
                // result.
                long num2 = Conversions.ToLong(NewLateBinding.LateGet(cadObj, null, ProtectedResources.DecodeString(1870), null, null, null, null));
                switch (index)
                {
                    case 0xc0:
                        // For 0xc0 the entity's own values are not used. The color comes from the
                        // document's layer, looked up by this entity's Layer name, which costs one
                        // more late-bound read.
                        return this.Document.Layers[this.Layer].Color;

                    case 0xc1:
                        // 0xc1, 0xc2 and any index not listed here all return the same (index,
                        // num2) pair as the fall-through at the end.
                        return new EntityColor(index, (int) num2);

                    case 0xc2:
                        return new EntityColor(index, (int) num2);

                    case 0xc3:
                    {
                        // For 0xc3 a third member is read and used as a position in
                        // C_Utility.ColorIndexes. The stored color is that table entry rather than
                        // num2, so a value of 5 yields ColorIndexes[5].
                        int num3 = Conversions.ToInteger(NewLateBinding.LateGet(cadObj, null, ProtectedResources.DecodeString(1896), null, null, null, null));
                        return new EntityColor(0xc3, C_Utility.ColorIndexes[num3]);
                    }
                }
                return new EntityColor(index, (int) num2);
            }
        }

        public double ConstantWidth
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Conversions.ToDouble(base.LateGet(ProtectedResources.DecodeString(1620), new object[0]));
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(1650), args);
            }
        }

        public C_Document Document
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Returns the document passed to the constructor; children made by Explode return
                // the same one.
                return this._Document;
            }
        }

        public double EndAngle
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (double) base.LateGet(ProtectedResources.DecodeString(2032), new object[0]);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(2052), args);
            }
        }

        public Point3D EndPoint
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // The GetObject result is cast straight to double[], so it must already be a
                // double array.
                return new Point3D((double[]) base.GetObject(ProtectedResources.DecodeString(1246), new object[0]));
            }
        }

        public double Height
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Conversions.ToDouble(base.LateGet(ProtectedResources.DecodeString(1424), new object[0]));
            }
        }

        public Point3D InsertionPoint
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return new Point3D((double[]) base.GetObject(ProtectedResources.DecodeString(1266), new object[0]));
            }
        }

        public double Length
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Conversions.ToDouble(base.LateGet(ProtectedResources.DecodeString(1584), new object[0]));
            }
        }

        public string Layer
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // The name returned here is the key used by the 0xc0 branch of Color to pick a
                // layer.
                return Conversions.ToString(base.LateGet(ProtectedResources.DecodeString(1184), new object[0]));
            }
        }

        public double LinearScaleFactor
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (double) base.LateGet(ProtectedResources.DecodeString(2140), new object[0]);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(2178), args);
            }
        }

        public double Measurement
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (double) base.LateGet(ProtectedResources.DecodeString(2320), new object[0]);
            }
        }

        public int NumberOfLoops
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // (int) unboxes, so the value must be a boxed Int32; a boxed short or double
                // throws InvalidCastException.
                return (int) base.LateGet(ProtectedResources.DecodeString(3056), new object[0]);
            }
        }

        public string ObjectName
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Conversions.ToString(base.LateGet(ProtectedResources.DecodeString(1198), new object[0]));
            }
        }

        public double Radius
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (double) base.LateGet(ProtectedResources.DecodeString(1952), new object[0]);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(1968), args);
            }
        }

        public string StyleName
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Conversions.ToString(base.LateGet(ProtectedResources.DecodeString(1380), new object[0]));
            }
        }

        public double TotalAngle
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (double) base.LateGet(ProtectedResources.DecodeString(2116), new object[0]);
            }
        }

        public double Rotation
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Conversions.ToDouble(base.LateGet(ProtectedResources.DecodeString(1440), new object[0]));
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(1460), args);
            }
        }

        public double ScaleFactor
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Conversions.ToDouble(base.LateGet(ProtectedResources.DecodeString(1480), new object[0]));
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(1506), args);
            }
        }

        public double StartAngle
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (double) base.LateGet(ProtectedResources.DecodeString(1984), new object[0]);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(2008), args);
            }
        }

        public Point3D StartPoint
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return new Point3D((double[]) base.GetObject(ProtectedResources.DecodeString(1222), new object[0]));
            }
        }

        public Point3D TextAlignmentPoint
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return new Point3D((double[]) base.GetObject(ProtectedResources.DecodeString(1298), new object[0]));
            }
        }

        public string TextOverride
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // (string) is a reference cast: null passes through as null, and any non-string
                // result throws.
                return (string) base.LateGet(ProtectedResources.DecodeString(2264), new object[0]);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(2292), args);
            }
        }

        public double TextHeight
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return (double) base.LateGet(ProtectedResources.DecodeString(2216), new object[0]);
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                C_Entity entity = this;
                object[] args = new object[] { value };
                entity.LateSet(ProtectedResources.DecodeString(2240), args);
            }
        }

        public string TextString
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                // Conversions.ToString turns a numeric result into text instead of throwing, as
                // the cast in TextOverride would.
                return Conversions.ToString(base.LateGet(ProtectedResources.DecodeString(1356), new object[0]));
            }
        }

        public bool Visible
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return Conversions.ToBoolean(base.LateGet(ProtectedResources.DecodeString(1338), new object[0]));
            }
        }

        // Methods
        [MethodImpl(MethodImplOptions.NoInlining)]
        public double[] Coordinates()
        {
            // Returns the flat array exactly as the late-bound read produced it, with no grouping
            // into points; GetCoordinate gives a single vertex as a Point3D.
            return (double[]) base.LateGet(ProtectedResources.DecodeString(1748), new object[0]);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Delete()
        {
            base.LateCall(ProtectedResources.DecodeString(1680), new object[0]);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Point2d[] DimPoint()
        {
            // Builds one command string from decoded pieces, with this entity's Handle spliced in
            // after the first piece, and sends it. The answer is read back from a document
            // variable right after SendCommand, so the command must have written it by then.
            string command = ProtectedResources.DecodeString(2346) + this.Handle + ProtectedResources.DecodeString(2402);
            command = command + ProtectedResources.DecodeString(2414);
            command = command + ProtectedResources.DecodeString(2474);
            command = command + ProtectedResources.DecodeString(2534);
            command = command + ProtectedResources.DecodeString(2594);
            command = command + ProtectedResources.DecodeString(2714);
            command = command + ProtectedResources.DecodeString(2792);
            this.Document.SendCommand(command);
            // The (string) cast lets null through, and the next test maps it, like the empty
            // string, to a null result.
            string result = (string) this.Document.GetVariable(ProtectedResources.DecodeString(2876));
            if ((result == null) || (result == ""))
            {
                return null;
            }
            // Conversion.Val reads the leading number of each field and yields 0 when there is
            // none. For example, "1,2,3,4,5,6" gives (1,2), (3,4) and (5,6), fields after the
            // sixth are ignored, and a field "x" becomes 0.
            string[] parts = result.Split(new char[] { ',' });
            // With fewer than six fields the three points cannot be built, so null is returned
            // instead of an index exception.
            if (parts.Length < 6)
            {
                return null;
            }
            Point2d[] points = new Point2d[3];
            points[0] = new Point2d(Conversion.Val(parts[0]), Conversion.Val(parts[1]));
            points[1] = new Point2d(Conversion.Val(parts[2]), Conversion.Val(parts[3]));
            points[2] = new Point2d(Conversion.Val(parts[4]), Conversion.Val(parts[5]));
            return points;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public double DimRotation()
        {
            // Follows the same send-then-read pattern as DimPoint with a shorter command. Because
            // of the unboxing cast, the variable must come back as a boxed double; null or a
            // string throws instead of giving a default.
            string command = ProtectedResources.DecodeString(2892) + this.Handle + ProtectedResources.DecodeString(2948);
            command = command + ProtectedResources.DecodeString(2960);
            this.Document.SendCommand(command);
            return (double) this.Document.GetVariable(ProtectedResources.DecodeString(3040));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public C_Entity[] Explode()
        {
            // A null result gives null, while an empty array gives an empty C_Entity array.
            object[] items = (object[]) base.LateGet(ProtectedResources.DecodeString(3098), new object[0]);
            if (items == null)
            {
                return null;
            }
            C_Entity[] entities = new C_Entity[items.Length];
            for (int i = 0; i < items.Length; i++)
            {
                // Each child wraps one returned object and shares this entity's document, so Color
                // and the dimension methods work on the children too.
                entities[i] = new C_Entity(items[i], this._Document);
            }
            return entities;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Bound2<double> GetBoundingBox()
        {
            object arg = null;
            object obj2 = null;
            // Both outputs start as null and are passed by reference through the copyBack flags.
            // The final true tells NewLateBinding.LateCall to ignore the call's return value,
            // because the results arrive only through the arguments.
            object[] objArray = new object[] { RuntimeHelpers.GetObjectValue(arg), RuntimeHelpers.GetObjectValue(obj2) };
            bool[] copyBack = new bool[] { true, true };
            NewLateBinding.LateCall(base.CadObj, null, ProtectedResources.DecodeString(1696), objArray, null, null, copyBack, true);
            // Only arguments whose copyBack flag is true after the call are copied out of
            // objArray; otherwise the locals keep their null start values.
            if (copyBack[0])
            {
                arg = RuntimeHelpers.GetObjectValue(objArray[0]);
            }
            if (copyBack[1])
            {
                obj2 = RuntimeHelpers.GetObjectValue(objArray[1]);
            }
            double[] numArray = (double[]) arg;
            double[] numArray2 = (double[]) obj2;
            // Only the first two elements of each array are used, so any third value is dropped. A
            // first array {1,2,0} and a second {5,7,0} give a box from (1,2) to (5,7).
            return new Bound2<double>(new Point2<double>(numArray[0], numArray[1]), new Point2<double>(numArray2[0], numArray2[1]));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public double GetBulge(int index)
        {
            object[] args = new object[] { index };
            return Conversions.ToDouble(base.LateGet(ProtectedResources.DecodeString(1564), args));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Point3D GetCoordinate(int index)
        {
            object[] args = new object[] { index };
            // The indexed result must be a double array, which Point3D turns into the point for
            // that vertex.
            return new Point3D((double[]) base.LateGet(ProtectedResources.DecodeString(1774), args));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Point2d GetWidth(int index)
        {
            double num = 0.0;
            double num2 = 0.0;
            // The index goes in by value (copyBack false), while the two doubles start at 0.0 and
            // are filled by reference; a width not copied back stays 0.0.
            object[] pArgs = new object[] { index, RuntimeHelpers.GetObjectValue(num), RuntimeHelpers.GetObjectValue(num2) };
            bool[] copyBack = new bool[] { false, true, true };
            NewLateBinding.LateCall(base.CadObj, null, ProtectedResources.DecodeString(1728), pArgs, null, null, copyBack, true);
            if (copyBack[1])
            {
                // (double) unboxes, so each written-back width must be a boxed double.
                num = (double) RuntimeHelpers.GetObjectValue(pArgs[1]);
            }
            if (copyBack[2])
            {
                num2 = (double) RuntimeHelpers.GetObjectValue(pArgs[2]);
            }
            // The returned Point2d carries the two widths at the index, not a position.
            return new Point2d(num, num2);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public object Item(object index)
        {
            object[] arguments = new object[] { RuntimeHelpers.GetObjectValue(index) };
            // IgnoreReturn is false here, so the late-bound call's result is returned as a plain
            // object and is not wrapped in a C_Entity.
            return NewLateBinding.LateCall(base.CadObj, null, ProtectedResources.DecodeString(3116), arguments, null, null, null, false);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetBulge(int index, double value)
        {
            // Sent as a method call with index and value, unlike SetCoordinate, which assigns an
            // indexed member through LateSet.
            object[] args = new object[] { index, value };
            base.LateCall(ProtectedResources.DecodeString(1600), args);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetCoordinate(int index, Point3D pt)
        {
            // The point is converted to a double array first, so the wrapped object gets an array
            // argument after the index.
            double[] numArray = (double[]) pt;
            string name = ProtectedResources.DecodeString(1798);
            object[] args = new object[] { index, numArray };
            base.LateSet(name, args);
        }
    }
}
