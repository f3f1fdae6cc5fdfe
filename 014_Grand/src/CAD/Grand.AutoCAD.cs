/*
 * Wraps CAD objects that are reached only through late binding: a text style, the collection of
 * text styles, and a utility object for interactive input. Each property forwards to the member of
 * the same name on the wrapped object through the inherited LateGet, LateSet, LateCall and
 * GetObjectValue helpers, and converts results with Visual Basic conversion rules. Collection
 * lookups and Add wrap every returned object in a new AcadTextStyle, so two lookups of one style
 * give two wrappers. AcadUtility keeps its owning AcadDocument so that selection can delete and
 * recreate the document's selection set before prompting.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Grand.CAD
{
	public class AcadTextStyle : AcadObject
	{
		internal AcadTextStyle(object obj) : base(obj)
		{
		}

		public string Name
		{
			get
			{
				return Conversions.ToString(LateGet("Name"));
			}
			set
			{
				LateSet("Name", value);
			}
		}

		public string BigFontFile
		{
			get
			{
				return Conversions.ToString(LateGet("BigFontFile"));
			}
			set
			{
				LateSet("BigFontFile", value);
			}
		}

		public string FontFile
		{
			get
			{
				return Conversions.ToString(LateGet("FontFile"));
			}
			set
			{
				LateSet("FontFile", value);
			}
		}

		public double Height
		{
			get
			{
				return Conversions.ToDouble(LateGet("Height"));
			}
			set
			{
				LateSet("Height", value);
			}
		}

		public double Width
		{
			get
			{
				return Conversions.ToDouble(LateGet("Width"));
			}
			set
			{
				LateSet("Width", value);
			}
		}

		public AcadFontType Font
		{
			get
			{
				AcadFontType result = default(AcadFontType);
				// GetFont returns its results through arguments. After the call, the binder marks
				// in CopyBack which arguments matched by-reference parameters. Only those slots
				// hold values written back, so each field is taken from Args only when its flag is
				// set; otherwise it keeps its default, a null typeface and false.
				object[] Args = new object[] { result.Typeface, result.Bold, result.Italic, 0, 0 };
				bool[] CopyBack = { true, true, true, false, false };
				NewLateBinding.LateCall(cadObj, null, "GetFont", Args, null, null, CopyBack, true);
				if (CopyBack[0])
					result.Typeface = (string)Conversions.ChangeType(RuntimeHelpers.GetObjectValue(Args[0]), typeof(string));
				if (CopyBack[1])
					result.Bold = (bool)Conversions.ChangeType(RuntimeHelpers.GetObjectValue(Args[1]), typeof(bool));
				if (CopyBack[2])
					result.Italic = (bool)Conversions.ChangeType(RuntimeHelpers.GetObjectValue(Args[2]), typeof(bool));
				return result;
			}
			set
			{
				// SetFont receives the typeface, bold and italic flags, plus two more arguments
				// that are sent here as 0.
				object[] para = new object[] { value.Typeface, value.Bold, value.Italic, 0, 0 };
				LateCall("SetFont", para);
			}
		}
	}

	public struct AcadFontType
	{
		public string Typeface;
		public bool Bold;
		public bool Italic;
		public AcadFontType(string nTypeface)
		{
			Typeface = nTypeface;
			Bold = false;
			Italic = false;
		}
		public AcadFontType(string nTypeface, bool nBold, bool nItalic)
		{
			Typeface = nTypeface;
			Bold = nBold;
			Italic = nItalic;
		}
	}

	public class AcadTextStyles : AcadObject
	{
		internal AcadTextStyles(object obj) : base(obj)
		{
		}

		public int Count
		{
			get
			{
				return Conversions.ToInteger(LateGet("Count"));
			}
		}

		public AcadTextStyle this[int item]
		{
			get
			{
				// Item accepts either an index or a style name, and each call wraps the returned
				// object in a fresh AcadTextStyle.
				return new AcadTextStyle(GetObjectValue("Item", new object[] { item }));
			}
		}

		public AcadTextStyle this[string item]
		{
			get
			{
				return new AcadTextStyle(GetObjectValue("Item", new object[] { item }));
			}
		}

		public AcadTextStyle Add(string name)
		{
			return new AcadTextStyle(GetObjectValue("Add", new object[] { name }));
		}
	}

	public class AcadUtility : AcadObject
	{
		/// <summary>
		/// Owning document, used by SelectEntityS to delete the previous selection set and create a
		/// new one.
		/// </summary>
		private AcadDocument Document;
		internal AcadUtility(AcadDocument doc, object obj) : base(obj)
		{
			Document = doc;
		}

		/// <summary>
		/// Missing.Value fills the optional base-point argument. The result is read as a
		/// three-element array into X, Y and Z. A null result, or any exception from the call or
		/// from the conversions, returns null, so callers cannot tell a cancel from an error.
		/// </summary>
		public Point3d? GetPoint(string Txt)
		{
			try
			{
				object[] para = { Missing.Value, Txt };
				object rs = GetObjectValue("GetPoint", para);
				if (rs == null)
					return null;
				Point3d p = new Point3d
				{
					X = Conversions.ToDouble(LateIndexGet(rs, 0)),
					Y = Conversions.ToDouble(LateIndexGet(rs, 1)),
					Z = Conversions.ToDouble(LateIndexGet(rs, 2))
				};
				return p;
			}
			catch { }
			return null;
		}

		/// <summary>
		/// Same as the overload without a base point, except that pf is passed as an array of three
		/// doubles to serve as the prompt's base point.
		/// </summary>
		public Point3d? GetPoint(Point3d pf, string Txt)
		{
			try
			{
				double[] para1 = { pf.X, pf.Y, pf.Z };
				object[] para = { RuntimeHelpers.GetObjectValue(para1), Txt };
				object rs = GetObjectValue("GetPoint", para);
				if (rs == null)
					return null;
				Point3d p = new Point3d
				{
					X = Conversions.ToDouble(LateIndexGet(rs, 0)),
					Y = Conversions.ToDouble(LateIndexGet(rs, 1)),
					Z = Conversions.ToDouble(LateIndexGet(rs, 2))
				};
				return p;
			}
			catch { }
			return null;
		}

		/// <summary>
		/// Collects points until GetPoint returns null, and each prompt after the first uses the
		/// previous point as its base. Example: three picks and then a cancel give a list of three,
		/// while an immediate cancel gives an empty list.
		/// </summary>
		public List<Point3d> GetPointS()
		{
			List<Point3d> lst = new List<Point3d>();
			Point3d? pt = GetPoint("指定第一点:");
			while (pt.HasValue)
			{
				lst.Add(pt.Value);
				pt = GetPoint(pt.Value, "指定下一点");
			}
			return lst;
		}

		/// <summary>
		/// Passes slots for the entity, the pick point and a string, and builds a bit mask from the
		/// binder's copy-back flags: 1 for the entity slot, 2 for the point and 4 for the string. A
		/// non-null entity then ORs in 5. Example: entity and point copied back with a non-null
		/// entity give 1|2|5 = 7. Neither the object nor the point is returned.
		/// </summary>
		public int GetEntity()
		{
			object ent = null;
			double[] point = new double[3];
			string gr = "AAAA";

			object[] para = new object[]{ent, point, gr};
			bool[] coeval = new bool[]{true, true, false};
			NewLateBinding.LateCall(cadObj, null, "GetEntity", para, null, null, coeval, true);
			ent = para[0];
			int rs = 0;
			if (coeval[0])
				rs = 1;
			if (coeval[1])
				rs = rs | 2;
			if (coeval[2])
				rs = rs | 4;
			if (ent != null)
				rs = rs | 5;
			return rs;
		}

		/// <summary>
		/// The earlier selection set is deleted before a new one is created. With values, the type
		/// codes and values are split into two parallel arrays and passed as the filter to
		/// SelectOnScreen; null prompts without a filter. Any exception returns null.
		/// </summary>
		public AcadSelectionSet SelectEntityS(AcadTypeValue[] values)
		{
			try
			{
				Document.DeleteSele();
				object acobj = Document.CreateSelection();
				if (values != null)
				{
					short[] tps = new short[values.Length];
					object[] vals = new object[values.Length];
					for (int i = 0; i < values.Length; i++)
					{
						tps[i] = values[i].TypeCode;
						vals[i] = values[i].Value;
					}

					object[] para = { tps, vals };
					NewLateBinding.LateCall(acobj, null, "SelectOnScreen", para, null, null, null, true);
				}
				else
					NewLateBinding.LateCall(acobj, null, "SelectOnScreen", null, null, null, null, true);

				return new AcadSelectionSet(acobj);
			}
			catch
			{
				return null;
			}
		}
	}
}
