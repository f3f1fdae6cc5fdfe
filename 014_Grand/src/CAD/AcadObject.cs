/*
 * Wraps AutoCAD ActiveX objects held as plain object and reaches their members by name through
 * Visual Basic late binding. AcadObject keeps the wrapped object and the get, set and call
 * helpers. AcadDocument and AcadSelectionSet build on those helpers, and AcadTypeValue pairs a DXF
 * group code with its value.
 */
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace Grand.CAD
{
	/// <summary>
	/// Late-bound wrapper over an AutoCAD ActiveX object handed in by the caller.
	/// </summary>
	public class AcadObject
	{
		protected object cadObj;

		public AcadObject(object obj)
		{
			cadObj = obj;
		}

		protected object LateGet(string name)
		{
			// Reads a member by name with no arguments; the null type and argument-name slots
			// leave the binder to resolve the member at run time.
			return NewLateBinding.LateGet(cadObj, null, name, new object[0], null, null, null);
		}

		protected void LateSet(string name, object value)
		{
			NewLateBinding.LateSet(cadObj, null, name, new object[] { value }, null, null);
		}

		protected object LateCall(string name, object[] args)
		{
			// Uses LateGet rather than LateCall so that the member's return value comes back; args
			// are handed to the named member in order.
			return NewLateBinding.LateGet(cadObj, null, name, args, null, null, null);
		}

		/// <summary>
		/// The result of a late call, unwrapped from any boxed value type.
		/// </summary>
		protected object GetObjectValue(string name, object[] args)
		{
			return RuntimeHelpers.GetObjectValue(LateCall(name, args));
		}

		/// <summary>
		/// Works on any late-bound object passed in rather than on cadObj, with the index as the
		/// only argument.
		/// </summary>
		protected static object LateIndexGet(object obj, int index)
		{
			return NewLateBinding.LateIndexGet(obj, new object[] { index }, null);
		}
	}

	public class AcadDocument : AcadObject
	{
		public AcadDocument(object doc) : base(doc)
		{
		}

		public AcadUtility Utility
		{
			get { return new AcadUtility(this, LateGet("Utility")); }
		}

		public AcadTextStyles TextStyles
		{
			get { return new AcadTextStyles(LateGet("TextStyles")); }
		}

		/// <summary>
		/// Deletes every selection set of the document.
		/// </summary>
		public void DeleteSele()
		{
			object sets = LateGet("SelectionSets");
			int n = Conversions.ToInteger(NewLateBinding.LateGet(sets, null, "Count", new object[0], null, null, null));
			// Walks from the last index down, so deleting a set never shifts the index of a set
			// still to be visited.
			for (int i = n - 1; i >= 0; i--)
			{
				object s = NewLateBinding.LateGet(sets, null, "Item", new object[] { i }, null, null, null);
				NewLateBinding.LateCall(s, null, "Delete", new object[0], null, null, null, true);
			}
		}

		public object CreateSelection()
		{
			object sets = LateGet("SelectionSets");
			// Adds a set under a fixed name; calling DeleteSele first removes any earlier set with
			// that name, since it deletes every set.
			return NewLateBinding.LateGet(sets, null, "Add", new object[] { "GrandSelection" }, null, null, null);
		}
	}

	public class AcadSelectionSet : AcadObject
	{
		public AcadSelectionSet(object obj) : base(obj)
		{
		}

		public int Count
		{
			get { return Conversions.ToInteger(LateGet("Count")); }
		}

		public object this[int index]
		{
			get { return GetObjectValue("Item", new object[] { index }); }
		}
	}

	/// <summary>
	/// One DXF group of a selection filter.
	/// </summary>
	public struct AcadTypeValue
	{
		public short TypeCode;
		public object Value;

		public AcadTypeValue(short typeCode, object value)
		{
			TypeCode = typeCode;
			Value = value;
		}
	}
}
