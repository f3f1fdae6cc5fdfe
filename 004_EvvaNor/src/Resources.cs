using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Runtime.CompilerServices;
using Security.Licensing;
namespace EvvaNor
{
	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), DebuggerNonUserCode]
	internal class Resources
	{
		private static System.Resources.ResourceManager resourceMan;

		private static CultureInfo resourceCulture;

		[MethodImpl(MethodImplOptions.NoInlining)]
		internal Resources()
		{
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static System.Resources.ResourceManager ResourceManager
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				if (object.ReferenceEquals(Resources.resourceMan, null))
				{
					System.Resources.ResourceManager resourceManager = new System.Resources.ResourceManager("EvvaNor.Resources", typeof(Resources).Assembly);
					Resources.resourceMan = resourceManager;
				}
				return Resources.resourceMan;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static CultureInfo Culture
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return Resources.resourceCulture;
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				Resources.resourceCulture = value;
			}
		}

		internal static Bitmap 停止
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19316), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 删除
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19324), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 删除1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19332), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 删除2
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19342), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 剪切
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19352), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 区段0
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19360), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 区段1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19370), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 单箭头
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19380), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 单箭头2
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19390), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 单箭头3
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19402), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 单箭头4
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19414), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 双箭头
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19426), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 复制
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19436), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 复制1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19444), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 对
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19454), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 文章2
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19460), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 新增栋号
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19470), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 新建
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19482), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 新建1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19490), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 查看
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19500), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 查看2
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19508), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 标志
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19518), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 栋号0
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19526), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 栋号1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19536), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 楼层0
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19546), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 楼层1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19556), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 添加
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19566), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 粘贴
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19574), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 粘贴1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19582), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 统计
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19592), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 统计1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19600), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 表0
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19610), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}

		internal static Bitmap 表1
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				object @object = Resources.ResourceManager.GetObject(NativeBridge.ResolveString(19618), Resources.resourceCulture);
				return (Bitmap)@object;
			}
		}
	}
}
