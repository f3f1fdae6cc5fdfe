/*
 * Fills each public field of a type, chosen by row number, with a delegate to a method found from
 * that field's metadata token; both lookups use this assembly's manifest module, which the static
 * constructor caches.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace DelegateBinding
{
	internal class DelegateBinder
	{
		internal delegate void ObjectHandler(object o);

		internal static Module module;

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void BindFields(int typemdt)
		{
			// 0x02000000 is the TypeDef table tag, so row 5 becomes token 0x02000005.
			Type type = DelegateBinder.module.ResolveType(33554432 + typemdt);
			FieldInfo[] fields = type.GetFields();
			MethodInfo method;
			for (int i = 0; i < fields.Length; i++)
			{
				FieldInfo fieldInfo = fields[i];
				// A field token such as 0x04000007 plus 0x06000000 gives 0x0A000007, the MemberRef
				// token with the same row.
				method = (MethodInfo)DelegateBinder.module.ResolveMethod(fieldInfo.MetadataToken + 100663296);
				fieldInfo.SetValue(null, (MulticastDelegate)Delegate.CreateDelegate(type, method));
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public DelegateBinder()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.UaQrs0pzXQ5FU();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		static DelegateBinder()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.UaQrs0pzXQ5FU();
			DelegateBinder.module = typeof(DelegateBinder).Assembly.ManifestModule;
		}
	}
}
