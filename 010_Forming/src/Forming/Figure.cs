using System;
using System.Collections.Generic;
using System.Drawing;

namespace Forming {

	/// <summary>
	/// 实体基类
	/// <summary>
	public abstract class Figure {

		/// <summary>
		/// 实体属主
		/// <summary>
		internal Forming ownerDocument;

		/// <summary>
		/// 临时属性
		/// <summary>
		internal byte flags;

		/// <summary>
		/// 实体的标签
		/// <summary>
		string tags;

		/// <summary>
		/// 实体颜色
		/// <summary>
		uint c = 0xffffffff;

		/// <summary>
		/// 实体属主
		/// <summary>
		public Forming Doc {
			get { return (ownerDocument); }
		}

		/// <summary>
		/// 选择状态改变时。
		/// <summary>
		public event SelectStateChangeEventHandler SelectStateChange;

		/// <summary>
		/// 选择状态改变时触发。
		/// <summary>
		internal void RaiseSelectStateChange() {
			if (SelectStateChange != null) {
				// Passes the current IsSelect, so the selection bit must be changed before raising
				// the event.
				SelectStateChange(this, IsSelect);
			}
		}

		/// <summary>
		/// 实体标签
		/// <summary>
		public string Layer {
			get { return tags == null ? "" : tags; }
			set {

				// The value is trimmed, and a blank layer is stored as null, which Layer reads
				// back as "".
				tags = value.Trim();
				if (tags == "") {
					tags = null;
				}
			}
		}

		/// <summary>
		/// 实体颜色
		/// <summary>
		public Color Color {
			get {
				int r = (int)(c >> 24);
				int g = (int)((c >> 16) & 0xff);
				int b = (int)((c >> 8) & 0xff);
				int a = (int)(c & 0xff);
				return Color.FromArgb(r, g, b, a);
			}
			set { c = (uint)value.ToArgb(); }
		}

		/// <summary>
		/// 该实体是否处于选定状态
		/// <summary>
		public bool IsSelect {
			// Bit 0x04 holds the selection and bit 0x08 holds the focus. Masking with 0xf7 clears
			// only the focus bit and keeps the other bits.
			get { return 4 == (flags & 0x04); }
		}

		/// <summary>
		/// 是否处于热点状态
		/// <summary>
		public bool Focus {
			get { return 8 == (flags & 0x08); }
			set {
				if (value) flags |= 0x08;
				else flags &= 0xf7;
			}
		}

		/// <summary>
		/// 绘制实体，注意：原点坐标等于点(0,0)，在绘图前须移动原点到正确的位置。
		/// <param name="g">绘图工具</param>
		/// <summary>
		protected virtual void Draw(Monitor g) {
		}

		/// <summary>
		/// 外界调用的绘制方法。
		/// <param name="a">绘图工具</param>
		/// <summary>
		internal void InvokeDraw(Monitor a) {
			Draw(a);
		}

		/// <summary>
		/// 获取夹点用于实体编辑
		/// <param name="gs">夹点集合</param>
		/// <summary>
		protected virtual void GetGrips(List<Grip> gs) {
		}

		/// <summary>
		/// 获取夹点用于实体编辑
		/// <param name="gs">夹点集合</param>
		/// <summary>
		internal void InvokeGetGrips(List<Grip> gs) {
			GetGrips(gs);
		}

		/// <summary>
		/// 通过夹点移动实体
		/// <param name="a">夹点</param>
		/// <param name="b">移动向量</param>
		/// <summary>
		protected virtual void MoveGrip(Grip gp, Vectorf v) {
		}

		/// <summary>
		/// 外界调用的移动夹点方法
		/// <param name="a">夹点</param>
		/// <param name="b">移动向量</param>
		/// <summary>
		internal void InvokeMoveGrip(Grip a, Vectorf b) {
			MoveGrip(a, b);
		}

		/// <summary>
		/// 变换图形或者使用图形。
		/// <param name="m">矩阵</param>
		/// <summary>
		public virtual void Transform(MatrixF m) {
		}

		/// <summary>
		/// 拖动处理函数
		/// <summary>
		protected virtual bool Drag(MatrixF m, Editor e) {
			return false;
		}

		/// <summary>
		/// 外界调用的拖动处理函数
		/// <summary>
		internal bool InvokeDrag(MatrixF a, Editor b) {
			return Drag(a, b);
		}

		/// <summary>
		/// 接收文本框的输入
		/// <summary>
		/// <param name="edit">编辑框标签</param>
		/// <param name="value">数字</param>
		/// <summary>
		protected virtual bool ReceiveInput(string edit, string value) {
			return false;
		}

		/// <summary>
		/// 外界调用的接收文本框的输入
		/// <param name="a">编辑框标签</param>
		/// <param name="b">数字</param>
		/// <summary>
		internal bool InvokeReceiveInput(string a, string b) {
			return ReceiveInput(a, b);
		}

		/// <summary>
		/// 将实体写入到文本文档
		/// <param name="f">文本文档</param>
		/// <summary>
		protected virtual void WriteFile(FStream f) {
			// The write order is a zero byte, then the colour, then the layer. ReadFile reads in
			// the same order and skips the byte, so overrides must keep both sides matched.
			f.WByte(0);
			f.WUInt32(c);
			if (tags == null) f.WString("");
			else f.WString(tags);
		}

		/// <summary>
		/// 外界调用的将实体写入到文本文档
		/// <param name="a">文本文档</param>
		/// <summary>
		internal void InvokeWriteFile(FStream a) {
			WriteFile(a);
		}

		/// <summary>
		/// 从文本文档中读取实体
		/// <param name="f">文本文档</param>
		/// <summary>
		protected virtual void ReadFile(FStream f) {
			f.RByte();
			c = f.RUInt32();
			// Goes through Layer so that loading applies the same trimming and blank-to-null rule.
			Layer = f.RString();
		}

		/// <summary>
		/// 外界调用的从文本文档中读取实体
		/// <param name="a">文本文档</param>
		/// <summary>
		internal void InvokeReadFile(FStream a) {
			ReadFile(a);
		}

		/// <summary>
		/// 生成当前实体的副本
		/// <summary>
		public virtual Figure Clone() {
			Figure f = null;
			using (FStream s = new FStream()) {
				WriteFile(s);
				// Needs a parameterless constructor, which may be non-public. The copy holds only
				// what WriteFile writes and ReadFile reads.
				f = (Figure)Activator.CreateInstance(this.GetType(), true);
				s.Position = 0;
				f.ReadFile(s);
			}
			return f;
		}
	}
}
