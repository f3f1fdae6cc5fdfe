/*
 * Holds a text figure's insertion point, content, height, angle, alignment and horizontal scale.
 * It serves the Figure overrides for drawing, grips, input, transforms and persistence. Grips and
 * transforms act only on the insertion point.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Runtime.CompilerServices;

namespace Forming {
    public class fText : Figure {

        Pointf p;
        string txt;
        float height;
        float angle;
        /// <summary>
        /// The horizontal scale defaults to 1, so text from either constructor is unscaled until
        /// Xscale is set.
        /// </summary>
        float xs = 1;
        /// <summary>
        /// Alignment is kept in one byte. The setter's cast keeps only the low 8 bits, so setting
        /// 257 stores 1.
        /// </summary>
        byte a;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public fText() : base() { }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public fText(Pointf pt, string txt, float h) : base() {
            this.p = pt;
            this.txt = txt;
            this.height = h;
        }

        /// <summary>
        /// 文本的绘制插入点
        /// </summary>
        public Pointf Point { get => p; set => p = value; }

        /// <summary>
        /// 文本内容
        /// </summary>
        public string Text { get => txt; set => txt = value; }

        /// <summary>
        /// 文本高度
        /// </summary>
        public float Height { get => height; set => height = value; }

        /// <summary>
        /// 文本角度
        /// </summary>
        public float Angle { get => angle; set => angle = value; }

        /// <summary>
        /// 文本对齐方式左、中、右
        /// </summary>
        public int Alignment { get => a; set => a = (byte)value; }

        /// <summary>
        /// 文本横向缩放
        /// </summary>
        public float Xscale { get => xs; set => xs = value; }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void Draw(Monitor g) {
            g.SetEdit("123");
            // Draws 600-unit guide lines, one offset by -50 in y and one at Height + 50, with the
            // text placed at p.
            g.DrawLine(p + new Vectorf(0, -50), p + new Vectorf(600, -50));
            g.DrawText(txt, p, height, angle, a, xs);
            g.DrawLine(p + new Vectorf(0, Height + 50), p + new Vectorf(600, Height + 50));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void GetGrips(List<Grip> gs) {
            gs.Add(new Grip(p, 0, false));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void MoveGrip(Grip gp, Vectorf v) {
            // The grip is created at p, so its point plus the drag vector is the new insertion
            // point.
            p = gp.Point + v;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override bool ReceiveInput(string edit, string value) {
            // Null or empty input is refused and leaves the text unchanged. Any other value
            // replaces it whole.
            if (string.IsNullOrEmpty(value) || value == "") {
                return false;
            }

            txt = value;
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override void Transform(MatrixF m) {
            // Only the insertion point is mapped through m. Height, angle and scale stay as they
            // are.
            p = m * p;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void WriteFile(FStream f) {
            // The fields are written in the exact order ReadFile reads them, so both methods must
            // change together.
            base.WriteFile(f);
            f.WPoint(p);
            f.WString(txt);
            f.WSingle(height);
            f.WSingle(angle);
            f.WSingle(xs);
            f.WByte(a);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        protected override void ReadFile(FStream f) {
            base.ReadFile(f);
            p = f.RPoint();
            txt = f.RString();
            height = f.RSingle();
            angle = f.RSingle();
            xs = f.RSingle();
            a = f.RByte();
        }
    }
}
