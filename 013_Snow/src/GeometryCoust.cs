/*
 * Forwards every drawing call unchanged to another Geometry, except for one string. EditText
 * counts calls, and the call whose zero-based count equals index arms a hide flag. The next
 * DrawString or DrawMString clears that flag and returns without drawing. Strokes drawn between
 * EditText and the string do not touch the flag. An index below 0 never matches, so nothing is
 * hidden.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Grand;

namespace Snow
{
    /// <summary>
    /// Draws through another geometry, leaving out the string that follows the index-th
    /// EditText call (from 0): the text an EditTextBox is showing in its place.
    /// </summary>
    internal class GeometryCoust : Geometry
    {
        /// <summary>
        /// Colour, matrices and naming all live in inner; this wrapper keeps only the counting
        /// state.
        /// </summary>
        private readonly Geometry inner;
        private readonly int index;
        /// <summary>
        /// Never reset, so a second pass through the same wrapper keeps counting from where the
        /// first pass ended.
        /// </summary>
        private int editCount;
        private bool hide;

        internal GeometryCoust(Geometry inner, int index)
            : base(inner.mContext, inner.DimS)
        {
            this.inner = inner;
            this.index = index;
            // The region is taken once, at construction.
            _ViewRegion = inner._ViewRegion;
        }

        public override void EditText(object data)
        {
            // Any non-matching EditText sets hide back to false, so an unused flag does not leak
            // to a later string; with index 1, the calls give false, true, false.
            hide = editCount++ == index;
            inner.EditText(data);
        }

        public override void DrawString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            // Clearing the flag here means at most one string is hidden for each matching
            // EditText.
            if (hide) { hide = false; return; }
            inner.DrawString(txt, pt, H, A, Xz, alignment);
        }

        public override void DrawMString(string txt, Point3d pt, double H, double A, double Xz, int alignment)
        {
            if (hide) { hide = false; return; }
            inner.DrawMString(txt, pt, H, A, Xz, alignment);
        }

        /// <summary>
        /// The pass-through calls below leave hide untouched.
        /// </summary>
        public override void SetColor(Color c) { inner.SetColor(c); }
        public override void SetColor(byte r, byte g, byte b, byte a) { inner.SetColor(r, g, b, a); }
        public override void SetColor(byte r, byte g, byte b) { inner.SetColor(r, g, b); }
        public override void PushMatrix() { inner.PushMatrix(); }
        public override void PopMatrix() { inner.PopMatrix(); }
        public override void Translated(Point3d pt) { inner.Translated(pt); }
        public override void Rotated(Vector3d n, double a) { inner.Rotated(n, a); }
        public override void Scaled(double x, double y, double z) { inner.Scaled(x, y, z); }
        public override void StartName(object data) { inner.StartName(data); }
        public override void EndName() { inner.EndName(); }
        public override void DrawLine(Point2d sp, Point2d ep, double startW, double endW) { inner.DrawLine(sp, ep, startW, endW); }
        public override void DrawLine(Point2d sp, Point2d ep) { inner.DrawLine(sp, ep); }
        public override void DrawLine(Point3d sp, Point3d ep) { inner.DrawLine(sp, ep); }
        public override void DrawLine(double x1, double y1, double x2, double y2) { inner.DrawLine(x1, y1, x2, y2); }
        public override void DrawPolyline(IList<PolyPoint> ps, double wide, bool close) { inner.DrawPolyline(ps, wide, close); }
        public override void DrawPolyline(IList<Point2d> ps, double wide, bool close) { inner.DrawPolyline(ps, wide, close); }
        public override void DrawPolyline(IList<Point2d> ps, bool close) { inner.DrawPolyline(ps, close); }
        public override void DrawPolyline(IList<Point3d> ps, bool close) { inner.DrawPolyline(ps, close); }
        public override void FillPolyline(IList<Point2d> ps, double h, bool close) { inner.FillPolyline(ps, h, close); }
        public override void FillPolyline(IList<Point3d> ps) { inner.FillPolyline(ps); }
        public override void FillPolyline(IList<Point2d> ps) { inner.FillPolyline(ps); }
        public override void FillPolyline(IList<Point2d> ps, int type, double zoom) { inner.FillPolyline(ps, type, zoom); }
        public override void FillPolyline(IList<PolyPoint> ps, int type, double zoom) { inner.FillPolyline(ps, type, zoom); }
        public override void DrawPolygon(Polygon ps, int mod) { inner.DrawPolygon(ps, mod); }
        public override void DrawPolygonList(PolygonList ps, int mod) { inner.DrawPolygonList(ps, mod); }
        public override void DrawCircle(Point3d pt, double r) { inner.DrawCircle(pt, r); }
        public override void FillCircle(Point3d pt, double r) { inner.FillCircle(pt, r); }
        public override void DrawArc(Point3d circle, double r, double startangle, double endangle) { inner.DrawArc(circle, r, startangle, endangle); }
        public override void DrawArc(Point2d sp, Point2d ep, double tu, double wide) { inner.DrawArc(sp, ep, tu, wide); }
        public override void DrawArc(Point2d sp, Point2d ep, double tu) { inner.DrawArc(sp, ep, tu); }
        public override void DrawCylinder(Point3d sp, Point3d ep, double sr, double er) { inner.DrawCylinder(sp, ep, sr, er); }
    }
}
