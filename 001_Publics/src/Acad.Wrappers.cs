/*
 * Thin adapters that take loosely typed object arguments, cast each to a concrete type, and
 * perform exactly one member access or library call on it. The types involved are CAD layers,
 * entities and selection sets, strings and regular-expression results, ADO.NET tables, rows and
 * views, WinForms controls, and generic collections. Calling code can hold everything as object
 * and route every operation through these methods; a wrong runtime type fails at the cast with
 * InvalidCastException. Several methods only make sense in sequence: a row from NewTableRow joins
 * its table only through AddRow on GetTableRows, and RegexMatch results are read through
 * GetMatchGroups, GetGroupByName and GetCaptureValue. NoInlining keeps each wrapper as its own
 * call frame instead of letting the JIT fold it into the caller.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using ToCAD;

namespace Publics
{
	public partial class Acad : Methods
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetActiveLayer(object e)
		{
			// The argument must be a string or null; any other type throws before the static
			// Document is reached.
			Document.ActiveLayer((string)e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetLayerAt(int e)
		{
			// Valid indexes are whatever the Layers collection accepts; GetLayerCount supplies the
			// bound for loops over it.
			return Layers.get_Item(e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetLayerOn(object e, bool l)
		{
			((Layer)e).LayerOn = l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetLayerCount()
		{
			return Layers.Count;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetLayerName2(object e)
		{
			// The name comes back as object, so it can go straight into StringEquals2 or
			// StringContains, which cast it back to string.
			return ((Layer)e).Name;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static bool StringEquals2(object e, object l)
		{
			// This is instance Equals, so a null first argument throws NullReferenceException
			// while a null second argument just gives false; comparison is ordinal and
			// case-sensitive, unlike the null-tolerant AreStringsEqual2.
			return ((string)e).Equals((string)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static bool StringContains(object e, object l)
		{
			// Ordinal and case-sensitive; an empty second string always yields true, and a null
			// second string throws ArgumentNullException.
			return ((string)e).Contains((string)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object LookupValue(object e, object l)
		{
			// Both arguments pass through unchanged to SelectWithFilter, and its result is
			// returned as is.
			return SelectWithFilter(e, l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetSelectionCount(object e)
		{
			return ((SelectionSet)e).Count;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object SplitString(object e, object l)
		{
			// No StringSplitOptions are given, so empty parts are kept: "A,B,,C" split on ','
			// gives four items, the third being "".
			return ((string)e).Split((char[])l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetSelectionItem(object e, int l)
		{
			return ((SelectionSet)e)[l];
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetEntityLayer(object e)
		{
			return ((Entity)e).Layer;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetSetCount(object e)
		{
			return ((HashSet<string>)e).Count;
		}

		/// <summary>
		/// The destination must be a string[] at least as long as the set, so size it with
		/// GetSetCount; a shorter array throws ArgumentException.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void CopySetTo(object e, object l)
		{
			((HashSet<string>)e).CopyTo((string[])l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetEntityColor(object e, int l)
		{
			((Entity)e).Color = l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static bool TryPlay(object e)
		{
			// The argument is cast to string and BoFang's boolean result is returned unchanged.
			return BoFang((string)e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetTextString(object e)
		{
			return ((Entity)e).TextString;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object TrimString(object e)
		{
			return ((string)e).Trim();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static bool IsEmptyString(object e)
		{
			// Returns true for both null and ""; a non-string argument still throws on the cast.
			return string.IsNullOrEmpty((string)e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ConcatStrings2(object e, object l)
		{
			// string.Concat treats null as empty, so ConcatStrings2(null, "x") returns "x" rather
			// than throwing.
			return string.Concat((string)e, (string)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static bool RegexIsMatch(object e, object l)
		{
			// The second argument is the pattern; the static Regex methods reuse a cache of parsed
			// patterns, and an invalid pattern throws ArgumentException.
			return Regex.IsMatch((string)e, (string)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object RegexMatch(object e, object l)
		{
			// A Match is returned even when nothing matches; since Match derives from Group,
			// IsGroupSuccess can test it before reading groups.
			return Regex.Match((string)e, (string)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetMatchGroups(object e)
		{
			return ((Match)e).Groups;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetGroupByName(object e, object l)
		{
			// A name that is not a group in the pattern does not throw; it yields a failed Group
			// whose Value is "".
			return ((GroupCollection)e)[(string)l];
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetCaptureValue(object e)
		{
			// Group and Match both derive from Capture, so either can be passed here.
			return ((Capture)e).Value;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ConcatFour(object e, object l, object n, object o)
		{
			return string.Concat((string)e, (string)l, (string)n, (string)o);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetPointFromString(object e)
		{
			return Utility.GetPoint((string)e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetPointWithPrompt(object e, object l)
		{
			// The first argument is passed through without a cast; only the prompt is cast to
			// string.
			return Utility.GetPoint(e, (string)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double SquareRoot(double e)
		{
			// Negative input gives NaN rather than an exception, e.g. SquareRoot(-4) is NaN.
			return Math.Sqrt(e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double MaxDouble(double e, double l)
		{
			// If either argument is NaN the result is NaN.
			return Math.Max(e, l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object AddPolyline(object e)
		{
			return Document.AddLightWeightPolyline((double[])e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetConstantWidth(object e, double l)
		{
			((Entity)e).ConstantWidth = l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetThickness(object e, double l)
		{
			((Entity)e).Thickness = l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object AddLine(object e, object l)
		{
			return Document.AddLine((double[])e, (double[])l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object AddText(object e, object l, double n)
		{
			return Document.AddText((string)e, (double[])l, n);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetRotation(object e, double l)
		{
			((Entity)e).Rotation = l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ReadXData(object e, object l)
		{
			return ((Entity)e).GetXData((string)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int ParseInt2(object e)
		{
			// Uses the current culture with default integer styles: " 12 " parses to 12, "12.5"
			// throws FormatException, values beyond Int32 throw OverflowException.
			return int.Parse((string)e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ConcatObjects2(object e, object l)
		{
			// Each object is turned into text with ToString and null counts as empty, so
			// ConcatObjects2(5, "m") gives "5m".
			return string.Concat(e, l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetCoordinates(object e)
		{
			return ((Entity)e).Coordinates;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetStringLength(object e)
		{
			return ((string)e).Length;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void RotateEntity(object e, object l, double n)
		{
			((Entity)e).Rotate((double[])l, n);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ToStringValue2(object e)
		{
			// Single-object Concat returns the value's ToString, or "" when the value is null.
			return string.Concat(e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetTableColumns(object e)
		{
			return ((DataTable)e).Columns;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Type GetTypeFromHandle(RuntimeTypeHandle e)
		{
			// Produces the Type that AddColumn takes as its third argument.
			return Type.GetTypeFromHandle(e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object AddColumn(object e, object l, Type n)
		{
			// Adds a column of the given type; a name already in the table throws
			// DuplicateNameException.
			return ((DataColumnCollection)e).Add((string)l, n);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object NewTableRow(object e)
		{
			// The new row has the table's columns but is not in the table until it is passed to
			// AddRow along with GetTableRows.
			return ((DataTable)e).NewRow();
		}

		/// <summary>
		/// The column name must exist or an ArgumentException is thrown, and the value must be
		/// convertible to that column's type.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetRowValue(object e, object l, object n)
		{
			((DataRow)e)[(string)l] = n;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetInsertionPoint(object e)
		{
			return ((Entity)e).InsertionPoint;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetGroupByIndex(object e, int l)
		{
			// Index 0 is the whole match and numbered groups start at 1; an index past the last
			// group yields a failed Group instead of throwing.
			return ((GroupCollection)e)[l];
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetRowValueAt(object e, int l, object n)
		{
			((DataRow)e)[l] = n;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetTableRows(object e)
		{
			return ((DataTable)e).Rows;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void AddRow(object e, object l)
		{
			((DataRowCollection)e).Add((DataRow)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetDefaultView(object e)
		{
			return ((DataTable)e).DefaultView;
		}

		/// <summary>
		/// The sort string lists column names with optional ASC or DESC, e.g. "Name ASC, Size
		/// DESC"; it reorders only the view, not the table.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetViewSort(object e, object l)
		{
			((DataView)e).Sort = (string)l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ToTable2(object e)
		{
			// Copies the view's rows, in the view's current sort order, into a new table, so
			// sorting by SetViewSort and then calling this yields a reordered table.
			return ((DataView)e).ToTable();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetCollectionCount(object e)
		{
			// InternalDataCollectionBase is the base of both DataRowCollection and
			// DataColumnCollection, so this one count serves rows and columns.
			return ((InternalDataCollectionBase)e).Count;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetRowAt(object e, int l)
		{
			return ((DataRowCollection)e)[l];
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetRowValueAt(object e, int l)
		{
			return ((DataRow)e)[l];
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static bool AreStringsEqual2(object e, object l)
		{
			// The static form tolerates null: two nulls are equal, one null gives false.
			return string.Equals((string)e, (string)l);
		}

		/// <summary>
		/// Removing shifts later rows down by one, so a forward loop that removes at i and then
		/// increments skips the following row.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void RemoveRowAt(object e, int l)
		{
			((DataRowCollection)e).RemoveAt(l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double GetEntityHeight(object e)
		{
			return ((Entity)e).Height;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetRowValue(object e, object l)
		{
			return ((DataRow)e)[(string)l];
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void DeleteEntity(object e)
		{
			((Entity)e).Delete();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double GetRotation(object e)
		{
			return ((Entity)e).Rotation;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetEntityLayer(object e, object l)
		{
			((Entity)e).Layer = (string)l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object CloneTable(object e)
		{
			// Clone copies the columns and constraints but none of the rows.
			return ((DataTable)e).Clone();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Cosine(double e)
		{
			// The angle is in radians.
			return Math.Cos(e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double Sine(double e)
		{
			return Math.Sin(e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetObjectName(object e)
		{
			return ((Entity)e).ObjectName;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double GetLinearScaleFactor(object e)
		{
			return ((Entity)e).LinearScaleFactor;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetTextOverride(object e)
		{
			return ((Entity)e).TextOverride;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double GetMeasurement(object e)
		{
			return ((Entity)e).Measurement();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double ParseDouble(object e)
		{
			// Parsed with the current culture, so whether "1,5" or "1.5" is accepted depends on
			// it; bad text throws FormatException, unlike ParseVal.
			return double.Parse((string)e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetTextPosition(object e)
		{
			return ((Entity)e).TextPosition;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetProgressMaximum(object e, int l)
		{
			((ProgressBar)e).Maximum = l;
		}

		/// <summary>
		/// A value outside the bar's Minimum to Maximum range throws ArgumentOutOfRangeException,
		/// so the maximum has to be set first.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetProgressValue(object e, int l)
		{
			((ProgressBar)e).Value = l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetControlVisible(object e, bool l)
		{
			((Control)e).Visible = l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Point GetControlLocation(object e)
		{
			return ((Control)e).Location;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetControlLocation(object e, Point l)
		{
			((Control)e).Location = l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static Size GetControlSize(object e)
		{
			return ((Control)e).Size;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetControlSize(object e, Size l)
		{
			((Control)e).Size = l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetTextString(object e, object l)
		{
			((Entity)e).TextString = (string)l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetStyleName(object e, object l)
		{
			((Entity)e).StyleName = (string)l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ConcatThree2(object e, object l, object n)
		{
			return string.Concat(e, l, n);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetControlText2(object e, object l)
		{
			((Control)e).Text = (string)l;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetTagString(object e)
		{
			return ((Entity)e).TagString;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetStyleName(object e)
		{
			return ((Entity)e).StyleName;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int AddToList(object e, object l)
		{
			// Returns the index at which the item was stored.
			return ((ArrayList)e).Add(l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object SubstringRange(object e, int l, int n)
		{
			// Start plus length must not exceed the string length or ArgumentOutOfRangeException
			// is thrown; "ABCDE" with 1 and 3 gives "BCD".
			return ((string)e).Substring(l, n);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object SubstringFrom(object e, int l)
		{
			// A start equal to the string length returns "" rather than throwing.
			return ((string)e).Substring(l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetListCount(object e)
		{
			return ((ArrayList)e).Count;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetListItem(object e, int l)
		{
			return ((ArrayList)e)[l];
		}

		/// <summary>
		/// Later items shift down one index after the removal.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void RemoveListItemAt(object e, int l)
		{
			((ArrayList)e).RemoveAt(l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetExceptionMessage(object e)
		{
			return ((Exception)e).Message;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static DialogResult ShowMessage(object e)
		{
			// Shows the text with only an OK button and blocks until the box is closed.
			return MessageBox.Show((string)e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetProgressMaximum(object e)
		{
			return ((ProgressBar)e).Maximum;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetProgressValue(object e)
		{
			return ((ProgressBar)e).Value;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ConcatArray(object e)
		{
			// Every element is converted with ToString and null elements count as empty.
			return string.Concat((object[])e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetStartPoint(object e)
		{
			return ((Entity)e).StartPoint;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetEndPoint(object e)
		{
			return ((Entity)e).EndPoint;
		}

		/// <summary>
		/// Sorts ascending in place; following it with ReverseIntList gives descending order.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SortIntList(object e)
		{
			((List<int>)e).Sort();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetIntListCount(object e)
		{
			return ((List<int>)e).Count;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void RemoveIntAt(object e, int l)
		{
			((List<int>)e).RemoveAt(l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void ReverseIntList(object e)
		{
			((List<int>)e).Reverse();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object AddColumnNamed(object e, object l)
		{
			// With no type given, the new column holds strings.
			return ((DataColumnCollection)e).Add((string)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetRecordCount(object e)
		{
			return ((List<string[]>)e).Count;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double RoundValue(double e)
		{
			// Midpoint values round to the even neighbor: 2.5 becomes 2 and 3.5 becomes 4.
			return Math.Round(e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object ForwardValue(object e)
		{
			// The argument goes unchanged to ExtractFontFamily and its result is returned.
			return ExtractFontFamily(e);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int MinInt(int e, int l)
		{
			return Math.Min(e, l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetHashtableValue(object e, object l)
		{
			// A missing key returns null rather than throwing.
			return ((Hashtable)e)[l];
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double GetAngle(object e)
		{
			return ((Entity)e).Angle;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SortDoubleList(object e)
		{
			((List<double>)e).Sort();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int GetDoubleListCount(object e)
		{
			return ((List<double>)e).Count;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetBoundingBox3(object e)
		{
			return ((Entity)e).GetBoundingBox();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static int MaxInt(int e, int l)
		{
			return Math.Max(e, l);
		}

		/// <summary>
		/// The third argument must be an object[]; it is handed to SetXData under the name given as
		/// the second.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void SetXData2(object e, object l, object n)
		{
			((Entity)e).SetXData((string)l, (object[])n);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object MatchWithRegex(object e, object l)
		{
			// The Regex instance fixes the pattern; call GetNextMatch on the result to walk
			// further matches.
			return ((Regex)e).Match((string)l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object GetNextMatch(object e)
		{
			// After the last match this returns a failed Match whose Success is false, which ends
			// a match loop.
			return ((Match)e).NextMatch();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static bool IsGroupSuccess(object e)
		{
			return ((Group)e).Success;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static object JoinStrings2(object e, object l)
		{
			// The separator comes first; null elements count as empty, so "," with {"a", "b"}
			// gives "a,b".
			return string.Join((string)e, (string[])l);
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static double ParseVal(object e)
		{
			// Val reads the leading number, skips blanks, stops at the first character it cannot
			// use and returns 0 when nothing is numeric: "12abc" gives 12, "abc" gives 0; it
			// always uses a period as the decimal separator.
			return Conversion.Val((string)e);
		}
	}
}
