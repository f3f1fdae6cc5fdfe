using System.CodeDom.Compiler;
using System.Configuration;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace BasePlate.Properties
{
	[GeneratedCode("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0")]
	internal sealed class Settings : ApplicationSettingsBase
	{
		private static Settings defaultInstance;

		[ApplicationScopedSetting, DebuggerNonUserCode, SpecialSetting(SpecialSetting.WebServiceUrl), DefaultSettingValue("http://service.example/WebService.asmx")]
		public string E筋模板软件_ser_EJService
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return (string)this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69702)];
			}
		}

		public static Settings Default
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return Settings.defaultInstance;
			}
		}

		[DefaultSettingValue(""), DebuggerNonUserCode, UserScopedSetting]
		public string Path
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return (string)this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69638)];
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69650)] = value;
			}
		}

		[DefaultSettingValue("300"), DebuggerNonUserCode, UserScopedSetting]
		public int distance
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return (int)this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69662)];
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69682)] = value;
			}
		}

		[DefaultSettingValue("H4sIAAAAAAAEAEvNKi1OLQIA81mulgYAAAA="), UserScopedSetting, DebuggerNonUserCode]
		public string u
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return (string)this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69746)];
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69752)] = value;
			}
		}

		[DefaultSettingValue("H4sIAAAAAAAEAEvNyswzNDM0cijOAgCgXtt6CwAAAA=="), DebuggerNonUserCode, UserScopedSetting]
		public string p
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return (string)this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69758)];
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69764)] = value;
			}
		}

		[DefaultSettingValue("H4sIAAAAAAAEAAEVAOr/6K+35o+S5YWl5Yqg5a+G6ZSB77yBnK4Z2RUAAAA="), DebuggerNonUserCode, UserScopedSetting]
		public string c
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return (string)this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69770)];
			}
			[MethodImpl(MethodImplOptions.NoInlining)]
			set
			{
				this[eTx3cVImML9DIa6P9h.etN7ru9NaY2PIZ7XEE.ejmAsiCMZ(69776)] = value;
			}
		}

		/// <summary>
		/// The protector's look-up (stubs/Protector) hands each accessor a placeholder instead of its
		/// property's name, and a getter and its setter different ones. The setting read or written
		/// is the one of the property whose accessor calls; other callers use the name they give.
		/// </summary>
		public override object this[string propertyName]
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get { return base[Caller(propertyName)]; }
			[MethodImpl(MethodImplOptions.NoInlining)]
			set { base[Caller(propertyName)] = value; }
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private static string Caller(string name)
		{
			MethodBase m = new StackFrame(2).GetMethod();
			return m.DeclaringType == typeof(Settings) && m.IsSpecialName ? m.Name.Substring(4) : name;
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		public Settings()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.UaQrs0pzXQ5FU();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		static Settings()
		{
			eubSsbdK97gmqXthiQ.eUc9bjVI2hakELayvm.UaQrs0pzXQ5FU();
			Settings.defaultInstance = (Settings)SettingsBase.Synchronized(new Settings());
		}
	}
}
