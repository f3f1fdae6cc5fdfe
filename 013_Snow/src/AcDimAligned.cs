/*
 * Models an aligned dimension as two measured points plus a signed offset of the dimension line,
 * measured perpendicular to the direction from start to end. The style comes from DimTypeName and
 * is resolved lazily from the owning SnowDraw's DimTypeS through the cached DimType property; Draw
 * and ToText fall back to DimType.Default when no style is found. Draw renders the dimension line,
 * two extension lines, tick marks and the measured or override text. ToText produces the same text
 * as an AcText entity. Grip edits and Transform recompute the offset so the dimension line follows
 * the moved points.
 */
namespace Snow
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Text;
    using Grand;

    internal class DimTypeConverter : StringConverter
    {
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The leading '\x0082' character marks the default entry; the DimTypeName setter
            // recognizes that first character and stores null instead.
            string item = '\x0082' + "默认";
            Entity instance = (Entity) context.Instance;
            List<string> values = new List<string> { item };
            // If the owning document is not a SnowDraw, the list offers only the default entry.
            if ((instance.doc != null) && (instance.doc is SnowDraw))
            {
                SnowDraw draw = instance.doc as SnowDraw;
                foreach (KeyValuePair<string, DimType> pair in draw.DimTypeS)
                {
                    values.Add(pair.Key);
                }
            }
            return new TypeConverter.StandardValuesCollection(values.ToArray());
        }

        /// <summary>
        /// Returning true limits the property grid to the listed values.
        /// </summary>
        public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
        {
            return true;
        }
    }

    public class AcDimAligned : Entity
    {
        private Point2d mStart;
        private Point2d mEnd;
        /// <summary>
        /// Holds the signed distance from the measured points to the dimension line; its sign
        /// chooses the side.
        /// </summary>
        private double mOffset;
        private string mText;
        /// <summary>
        /// A null name means the default style. mType caches the resolved style and is cleared
        /// whenever the name changes.
        /// </summary>
        internal string mTypeName;
        internal DimType mType;

        public AcDimAligned()
        {
        }

        public AcDimAligned(Point2d sp, Point2d ep, Point2d pt)
        {
            this.mStart = sp;
            this.mEnd = ep;
            Vector2d vector = this.mEnd - this.mStart;
            Vector2d vector2 = vector.Normal().Rotate90();
            // Stores the projection of pt - start onto the unit perpendicular. For example, start
            // (0,0), end (10,0) and pt (4,3) give an offset of magnitude 3.
            this.mOffset = vector2 * (pt - this.mStart);
        }

        /// <summary>
        /// Asks for the start point, the end point and then the dimension line position, each with
        /// a preview, and records the entity only if all three prompts succeed.
        /// </summary>
        internal static void _DrawDimAligned(Editor t)
        {
            PromptPointResult result = t.GetPoint("指定起点");
            if (result.Status == PromptStatus.OK)
            {
                t.StartRecord();
                PromptPointResult result2 = t.GetPoint("指定终点", new RubberLineJig(null, result.Value));
                if (result2.Status == PromptStatus.OK)
                {
                    PromptPointResult result3 = t.GetPoint("指定尺寸线位置", new DrawDimAlignedJig(result.Value.To2d(), result2.Value.To2d()));
                    if (result3.Status == PromptStatus.OK)
                    {
                        Point3d pt = result.Value;
                        Point3d pt2 = result2.Value;
                        Point3d pt3 = result3.Value;
                        AcDimAligned entity = new AcDimAligned(pt.To2d(), pt2.To2d(), pt3.To2d());
                        t.AddEntity(entity, true);
                        t.EndRecord();
                    }
                }
            }
        }

        public override void Draw(Geometry g)
        {
            DimType dimType = this.DimType;
            if (dimType == null)
            {
                dimType = Snow.DimType.Default;
            }
            Vector2d vector = (this.mEnd - this.mStart).Normal();
            Vector2d vector2 = vector.Rotate90();
            // num is the length of the measured segment, found by projecting end - start onto its
            // own unit direction. pt and pt2, computed next, are the ends of the dimension line.
            double num = vector * (this.mEnd - this.mStart);
            Point2d pt = this.mStart + (vector2 * this.mOffset);
            Point2d pt2 = this.mEnd + (vector2 * this.mOffset);
            // Extends the dimension line by LineLen beyond each end.
            Vector2d vector3 = vector * (double) dimType.LineLen;
            g.DrawLine(pt - vector3, pt2 + vector3);
            // Each extension line starts StartOff away from its measured point toward the
            // dimension line. When |offset| is at most StartOff, it starts on the dimension line
            // itself. The other end, computed next, overshoots the dimension line by BorderLen on
            // the side given by the sign of the offset.
            Point2d pt3 = (Math.Abs(this.mOffset) <= dimType.StartOff) ? pt : (pt - (vector2 * (this.mOffset + ((this.mOffset < 0.0) ? dimType.StartOff : ((double) (-dimType.StartOff))))));
            Point2d pt4 = pt + (vector2 * ((double) ((this.mOffset < 0.0) ? (-dimType.BorderLen) : dimType.BorderLen)));
            g.DrawLine(pt3, pt4);
            Point2d pt5 = (Math.Abs(this.mOffset) <= dimType.StartOff) ? pt2 : (pt2 - (vector2 * (this.mOffset + ((this.mOffset < 0.0) ? dimType.StartOff : ((double) (-dimType.StartOff))))));
            Point2d pt6 = pt2 + (vector2 * ((double) ((this.mOffset < 0.0) ? (-dimType.BorderLen) : dimType.BorderLen)));
            g.DrawLine(pt5, pt6);
            // The style's arrow color applies only to the ticks; the entity color is restored
            // after them.
            if (!dimType.ArrowColor.IsEmpty)
            {
                g.SetColor(dimType.ArrowColor);
            }
            // The diagonal vector + vector2 has length √2, so each half of a tick is about 0.99 ×
            // ArrowSize long.
            Vector2d vector5 = ((vector + vector2) * 0.69999999999999996) * ((double) dimType.ArrowSize);
            g.DrawLine(pt - vector5, pt + vector5, 20.0, 20.0);
            g.DrawLine(pt2 - vector5, pt2 + vector5, 20.0, 20.0);
            if (!dimType.ArrowColor.IsEmpty)
            {
                g.SetColor(base.Color);
            }
            if (!dimType.TextColor.IsEmpty)
            {
                g.SetColor(dimType.TextColor);
            }
            // The text is anchored at the middle of the dimension line.
            Point2d pt7 = pt + (vector * (num * 0.5));
            double item = vector.Angle();
            // Inside this window of direction angles, for example a direction of π, the text angle
            // is reduced by π and the text moves to the opposite side of the dimension line.
            if ((item > 1.6022122533307945) && (item < 4.743804906920587))
            {
                item -= 3.1415926535897931;
                pt7 = pt7 - (vector2 * dimType.TextOff);
            }
            else
            {
                pt7 = pt7 + (vector2 * dimType.TextOff);
            }
            // Uses the override text if one is set; otherwise uses |length| × Proportion rounded.
            // For example, 12.4 × 2 gives 24.8, which is shown as 25.
            string s = (this.mText == null) ? Math.Round(Math.Abs(num) * dimType.Proportion).ToString() : this.mText;
            g.DrawString(s, pt7.To3d(), dimType.TextHeight, item, dimType.Xz, 1);
        }

        /// <summary>
        /// The grip Data values are 0 for the start, 1 for the end, and 2 and 3 for the ends of the
        /// dimension line.
        /// </summary>
        public override void GetGripPoints(System.Collections.Generic.List<Grip> gs)
        {
            Vector2d vector = (this.mEnd - this.mStart).Normal();
            Vector2d vector2 = (vector.Rotate90() * this.mOffset);
            gs.Add(new Grip(this.mStart, 0));
            gs.Add(new Grip(this.mEnd, 1));
            gs.Add(new Grip(this.mStart + vector2, 2));
            gs.Add(new Grip(this.mEnd + vector2, 3));
        }

        /// <summary>
        /// Moving a measured point keeps the opposite end of the dimension line fixed and
        /// recomputes the offset along the new direction. Moving a dimension-line grip changes only
        /// the offset.
        /// </summary>
        public override void MoveGripPoints(Grip gp, Vector3d offset)
        {
            int num = (int) gp.Data;
            Vector2d vector = (this.mEnd - this.mStart).Normal();
            Vector2d vector2 = (vector.Rotate90() * this.mOffset);
            Point2d mStart = this.mStart;
            Point2d mEnd = this.mEnd;
            Point2d point = this.mStart + vector2;
            Point2d point2 = this.mEnd + vector2;
            if (num == 0)
            {
                mStart += gp.V;
                this.mStart = mStart;
                vector = (this.mEnd - this.mStart).Normal();
                this.mOffset = vector.Rotate90() * (point2 - this.mStart);
            }
            else if (num == 1)
            {
                mEnd += gp.V;
                this.mEnd = mEnd;
                vector = (this.mEnd - this.mStart).Normal();
                this.mOffset = vector.Rotate90() * (point - this.mStart);
            }
            else if (num == 2)
            {
                point += gp.V;
                this.mOffset = vector.Rotate90() * (point - this.mStart);
            }
            else if (num == 3)
            {
                point2 += gp.V;
                this.mOffset = vector.Rotate90() * (point2 - this.mStart);
            }
        }

        public override void ReadFiele(SnowFile f)
        {
            base.ReadFiele(f);
            // Reads a leading byte; a value above 0 means a style name follows the text.
            // WriteFiele always writes 1.
            int num = f.ReadByte();
            this.mStart = f.ReadPoint2d();
            this.mEnd = f.ReadPoint2d();
            this.mOffset = f.ReadDouble();
            this.Text = f.ReadText(Encoding.UTF8);
            this.mTypeName = null;
            if (num > 0)
            {
                string txt = f.ReadText(Encoding.UTF8);
                // An empty stored name is read as the default style.
                if (txt != "")
                {
                    this.mTypeName = txt;
                }
            }
        }

        /// <summary>
        /// Repeats the text placement from Draw. Alignment 1 matches the last argument of
        /// DrawString there.
        /// </summary>
        public AcText ToText()
        {
            DimType dimType = this.DimType;
            if (dimType == null)
            {
                dimType = Snow.DimType.Default;
            }
            Vector2d vector = (this.mEnd - this.mStart).Normal();
            Vector2d vector2 = vector.Rotate90();
            double num = vector * (this.mEnd - this.mStart);
            Point2d pt = this.mStart + (vector2 * this.mOffset);
            Point2d point = pt + (vector * (num * 0.5));
            double angle = vector.Angle();
            if ((angle > 1.6022122533307945) && (angle < 4.743804906920587))
            {
                angle -= 3.1415926535897931;
                point = point - (vector2 * dimType.TextOff);
            }
            else
            {
                point = point + (vector2 * dimType.TextOff);
            }
            string txt = (this.mText == null) ? Math.Round(Math.Abs(num) * dimType.Proportion).ToString() : this.mText;
            return new AcText(txt, point.To3d(), dimType.TextHeight) { Alignment = 1, Xscale = dimType.Xz, Angle = angle };
        }

        /// <summary>
        /// Maps one point of the dimension line together with both endpoints, then derives the
        /// offset again so the line follows the transformed geometry.
        /// </summary>
        public override void Transform(Matrax3d m)
        {
            Point2d point = this.mStart + ((this.mEnd - this.mStart).Normal().Rotate90() * this.mOffset);
            this.mStart = m * this.mStart;
            this.mEnd = m * this.mEnd;
            point = m * point;
            this.mOffset = (this.mEnd - this.mStart).Normal().Rotate90() * (point - this.mStart);
        }

        public override void WriteFiele(SnowFile f)
        {
            base.WriteFiele(f);
            f.WriteByte(1);
            f.WritePoint2d(this.mStart);
            f.WritePoint2d(this.mEnd);
            f.WriteDouble(this.mOffset);
            f.WriteText(this.mText, Encoding.UTF8);
            f.WriteText(this.mTypeName, Encoding.UTF8);
        }

        [Category("图形"), DisplayName("文字替代")]
        public string Text
        {
            get
            {
                // Returns an empty string when no override text is set; the setter stores null for
                // blank input and trims anything else.
                return ((this.mText != null) ? this.mText : "");
            }
            set
            {
                this.mText = string.IsNullOrWhiteSpace(value) ? null : value.Trim();
            }
        }

        [Browsable(true), TypeConverter(typeof(DimTypeConverter)), Category("图形"), EntityAttribute(Matching=true), DisplayName("样式")]
        public string DimTypeName
        {
            get
            {
                return ((this.mTypeName != null) ? this.mTypeName : "");
            }
            set
            {
                // Stores null for blank input or for the default-marker entry. The cache is
                // cleared in every case so that DimType resolves the style again.
                bool flag = string.IsNullOrWhiteSpace(value);
                this.mTypeName = flag ? null : value;
                if (!flag && (this.mTypeName[0] == '\x0082'))
                {
                    this.mTypeName = null;
                }
                this.mType = null;
            }
        }

        [Category("图形"), DisplayName("比例")]
        public double Proportion
        {
            get
            {
                DimType dimType = this.DimType;
                return ((dimType != null) ? dimType.Proportion : 1.0);
            }
        }

        [Browsable(false)]
        public DimType DimType
        {
            // Returns the cached style if present. Otherwise it returns null when no name is set,
            // or looks the name up in the SnowDraw's DimTypeS. A name that is not found is not
            // cached, so each later call looks it up again.
            get
            {
                if (this.mType != null)
                {
                    return this.mType;
                }
                if (this.mTypeName == null)
                {
                    return null;
                }
                if ((this.doc != null) && (this.doc is SnowDraw))
                {
                    SnowDraw draw = this.doc as SnowDraw;
                    if (draw.DimTypeS.ContainsKey(this.mTypeName))
                    {
                        this.mType = draw.DimTypeS[this.mTypeName];
                        return this.mType;
                    }
                }
                return null;
            }
        }

        /// <summary>
        /// Each preview frame builds a temporary dimension with no document, so it is drawn with
        /// DimType.Default.
        /// </summary>
        private class DrawDimAlignedJig : DrawJig
        {
            internal Point2d Pt1;
            internal Point2d Pt2;

            public DrawDimAlignedJig(Point2d pt1, Point2d pt2)
            {
                this.Pt1 = pt1;
                this.Pt2 = pt2;
            }

            public override void WorldDraw(Point3d pt, Geometry g)
            {
                g.SetColor(Color.White);
                new AcDimAligned(this.Pt1, this.Pt2, pt.To2d()).Draw(g);
            }
        }
    }
}
