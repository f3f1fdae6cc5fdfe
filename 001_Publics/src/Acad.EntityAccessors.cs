/*
 * Static helpers that take untyped objects, cast them to a ToCAD Entity, a list, an array or a
 * string, and read, set or transform one value. Every helper is marked NoInlining so each stays a
 * separate method call, and a wrong argument type raises InvalidCastException at the cast.
 */
using ToCAD;
using System;
using System.Management;
using System.Web.Script.Serialization;
using Microsoft.VisualBasic;
using System.Collections.Generic;

namespace Publics
{
    // Metodos internos
    public partial class Acad : Methods
    {
        /// <summary>
        /// Returns the Entity's Area property unchanged.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static double GetArea
(object e) => ((Entity)e).Area;

/// <summary>
/// Passes the index straight to get_Coordinate and returns its result as an object, so callers must
/// cast it themselves.
/// </summary>
[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static object GetCoordinate(object e,int l) => ((Entity)e).get_Coordinate(l);

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static void InitializeArrayData(object e,global::System.RuntimeFieldHandle l)
{
// Fills the array from the static data block that the field handle refers to, so that data must
// match the array's element type and size.
global::System.Runtime.CompilerServices.RuntimeHelpers.InitializeArray((global::System.Array)e,l);
}

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static object GetLeftText(object e,int l)
{
        // Takes the first l characters, e.g. "ABCDE" with 2 gives "AB"; an l larger than the
        // length gives the whole string, and a negative l throws.
        return Microsoft.VisualBasic.Strings.Left((string)e, l);
                }

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static double RoundValue(double e,int l)
{
        // Math.Round rounds midpoints to even by default, so 2.5 with 0 digits gives 2 and 3.5
        // gives 4; l must be between 0 and 15.
        return Math.Round(e,l);
                }

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static object GetRightText(object e,int l)
{
        // Takes the last l characters, e.g. "ABCDE" with 2 gives "DE".
        return Microsoft.VisualBasic.Strings.Right((string)e, l);
                }

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static double GetLength2
(object e) => ((Entity)e).Length;

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static bool IsClosed
(object e) => ((Entity)e).Closed;

/// <summary>
/// Copies every element of e into l starting at index n; this throws if l lacks room from n onward.
/// </summary>
[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static void CopyArrayTo
(object e,object l,int n) => ((Array)e).CopyTo((Array)l,n);

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static double GetConstantWidth
(object e) => ((Entity)e).ConstantWidth;

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static double GetThickness
(object e) => ((Entity)e).Thickness;

/// <summary>
/// Works only on a List&lt;string&gt;; GetArrayCount needs a List&lt;double[]&gt;.
/// </summary>
[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static int GetStringCount
(object e) => ((List<string>)e).Count;

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static int GetArrayCount
(object e) => ((List<double[]>)e).Count;

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static Entity.acAlignment GetAlignment
(object e) => ((Entity)e).Alignment;

/// <summary>
/// Writes the alignment back onto the same Entity object, changing it for every holder of that
/// reference.
/// </summary>
[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static void SetAlignment(object e,Entity.acAlignment l)
 => ((Entity)e).Alignment = l;

[global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
internal static float ParseFloat(object e)
{
        // Parsing follows the current culture, so "1,5" may parse or fail depending on the
        // machine; malformed text throws FormatException.
        return float.Parse((string)e);
                }
    }
}
