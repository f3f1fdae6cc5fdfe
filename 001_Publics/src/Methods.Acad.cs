/*
 * Draws lines, polylines and rotated text through helpers inherited from Methods, and labels
 * selected rebar polylines and lines with their lengths. The polyLineEntity, PolylineEntity and
 * currentEntity fields hold the last entity created or examined, so each call overwrites what the
 * previous one left there. DimensionReinforcingBarsLength1 reads each polyline's "jg" extended
 * data to place segment lengths and lap labels. DragSelectLine_OneWay and PickLineLength read
 * selected LINE entities, sort them along one axis, and return either merged coordinates or
 * adjusted lengths.
 */
namespace Publics
{
using System;
using System.Windows;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;
using System.Data;
using System.Net;
using ToCAD;
using Microsoft.VisualBasic;

public partial class Acad : Methods
{
        /// <summary>
        /// An empty layer name skips layer creation. A color of -1 leaves the entity color unset,
        /// and a Thickness of -1 skips thickness.
        /// </summary>
        public void DrawPolyLine(string layerName, double[] pt, float width, int color = -1, float Thickness = -1)
        {
                //Constructs a polyline entity through an array of points.
                if (layerName != "") AddLayer(layerName, color);
                polyLineEntity = (Entity)AddPolyline(pt);
                SetConstantWidth(polyLineEntity, width);
                if (color > -1) SetEntityColor(polyLineEntity, color);
                if (Thickness > -1) SetThickness(polyLineEntity, Thickness);
         }

        public void DrawLine(double[] ptSt, double[] ptEd, int color)
        {
                 PolylineEntity = (Entity)AddLine(ptSt, ptEd);
                SetEntityColor(PolylineEntity, color);
        }

        /// <summary>
        /// Unlike the overload above, this one sets a color only when it is greater than 0, so the
        /// default 0 keeps the entity's own color.
        /// </summary>
        public void DrawLine(string layerName, double[] ptSt, double[] ptEd, int color = 0)
        {
                SetActiveLayer(layerName);
                 PolylineEntity = (Entity)AddLine(ptSt, ptEd);
                if (color > 0) SetEntityColor(PolylineEntity, color);
        }
        
        public void DimensionText(string layerName, string txt, double[] pt, float fontHeight, double radian)
        {
                 // An empty layer name keeps the current active layer; PickLineLength relies on
                 // this by passing "".
                 if (layerName != "")  SetActiveLayer(layerName);
                 currentEntity  = (Entity)AddText(txt, pt, fontHeight);
                SetRotation(currentEntity, radian);

        }

          public void DimensionText(string txt, double[] pt, float fontHeight, int color)
          {
                     currentEntity  = (Entity)AddText(txt, pt, fontHeight);
                    SetEntityColor(currentEntity, color);
          }

    public void DimensionReinforcingBarsLength1(float bzzg)
    {
        TryPlay(LookupStrings.ResourceStrings.GetString(5914));
        SelectionSet SelLine = (SelectionSet)LookupValue("LWPOLYLINE", "");
        for (int t = 0; t < GetSelectionCount(SelLine); t++)
        {
            polyLineEntity = (Entity)GetSelectionItem(SelLine, t);
            // The extended data must hold at least six string entries. Index 0 is the segment
            // count, 1 is the code mapped to the start segment, 4 is the lap length and 5 is the
            // label prefix.
            List<object> lineData = (List<object>)ReadXData(polyLineEntity, "jg");
            int segmentCount = ParseInt2((string)lineData[0]);
            int startSegment = MapSymbolCode(ParseInt2((string)lineData[1]));
            int lapLength = ParseInt2((string)lineData[4]);
            string labelPrefix = (string)lineData[5];
            string labelText = labelPrefix;
            // The label is the prefix followed by the lap length, unless the prefix equals
            // resource string 5966.
            if (IsNotEqualText(labelPrefix, LookupStrings.ResourceStrings.GetString(5966))) labelText = (string)ConcatObjects2(labelText, lapLength);
            double[] textPoint = new double[3];
            double[] midPoint = new double[3];
            double[] coordinates = (double[])GetCoordinates(polyLineEntity);
            // The coordinates are flat x,y pairs, so n vertices give 2n values and n−1 segments,
            // with segment i running from vertex i to vertex i+1. For example, 8 values give 4
            // vertices and 3 segments.
            for (int i = 0; i < coordinates.Length / 2 - 1; i++)
            {
                double dx = AbsoluteValue(coordinates[i * 2 + 2] - coordinates[i * 2]);
                double dy = AbsoluteValue(coordinates[i * 2 + 3] - coordinates[i * 2 + 1]);
                double segmentLength = SquareRoot(dx * dx + dy * dy);
                // Segments shorter than 500 units get no length text and no lap label.
                if (segmentLength < 500) continue;

                double[] startPoint = new double[3];
                startPoint[0] = coordinates[i * 2];
                startPoint[1] = coordinates[i * 2 + 1];
                double[] endPoint = new double[3];
                endPoint[0] = coordinates[i * 2 + 2];
                endPoint[1] = coordinates[i * 2 + 3];
                double angle = AngleBetweenVectors(startPoint, endPoint);

                // Laps are added only when more than one segment is counted. The start segment
                // gets half a lap, the last segment in the range gets half, and segments between
                // get a full lap. With start 1, count 3 and lap 400, segments 1, 2 and 3 gain 200,
                // 400 and 200. lapLength/2 is integer division, so a lap of 405 adds 202.
                if (segmentCount > 1)
                {
                    if (i == startSegment)
                    {
                        segmentLength += lapLength / 2;
                    }
                    else if (i > startSegment && i < startSegment + segmentCount)
                    {
                        if (i >= startSegment + segmentCount - 1) segmentLength += lapLength / 2;
                        else segmentLength += lapLength;

                        int labelLength = GetStringLength(labelText);
                        // An angle within 0.1 rad of π/2 is treated as vertical. The label is then
                        // shifted left by 50 and down by a distance that scales with its length;
                        // otherwise it is shifted left and up by 50.
                        if (angle > 1.4707963267948965 && angle < 1.6707963267948966)
                        {
                            textPoint[0] = startPoint[0] - 50;
                            textPoint[1] = startPoint[1] - bzzg * 0.35 * labelLength;
                        }
                        else
                        {
                            textPoint[0] = startPoint[0] - bzzg * 0.35 * labelLength;
                            textPoint[1] = startPoint[1] + 50;
                        }
                        currentEntity = (Entity)AddText(labelText, textPoint, bzzg);
                        RotateEntity(currentEntity, textPoint, angle);
                    }
                }

                // The length text is RoundToMultiple(segmentLength, 5) converted to a string,
                // placed at the segment midpoint.
                string lengthText = (string)ToStringValue2(RoundToMultiple(segmentLength, 5));
                int lengthTextLength = GetStringLength(lengthText);
                midPoint[0] = (startPoint[0] + endPoint[0]) / 2;
                midPoint[1] = (startPoint[1] + endPoint[1]) / 2;
                // For angles between π/2 and π+0.1, both offsets are negated, which moves the text
                // to the opposite side of the midpoint.
                if (angle > 1.5707963267948966 && angle < 3.241592653589793)
                    midPoint = OffsetPointByAngle(midPoint, angle, -bzzg * 0.25, -lengthTextLength * bzzg * 0.3);
                else
                    midPoint = OffsetPointByAngle(midPoint, angle, bzzg * 0.25, lengthTextLength * bzzg * 0.3);
                currentEntity = (Entity)AddText(lengthText, midPoint, bzzg);
                RotateEntity(currentEntity, midPoint, angle);
            }
        }
    }

    /// <summary>
    /// Codes 1–4 map to 1; 5–8, 11 and 12 map to 2; 9 maps to 3; 10 maps to 4; anything else,
    /// including 0 and negatives, maps to 0.
    /// </summary>
    private int MapSymbolCode(int code)
    {
        int result = 0;
        if (code > 0 && code < 5) result = 1;
        else if ((code >= 5 && code < 9) || code == 11 || code == 12) result = 2;
        else if (code == 9) result = 3;
        else if (code == 10) result = 4;
        return result;
    }

    /// <summary>
    /// Returns an empty list when nothing is selected. Otherwise element 0 is the axis index used
    /// and the rest are sorted start coordinates with near-duplicates removed.
    /// </summary>
    public List<double> DragSelectLine_OneWay(string lbx, int gldyxt)
    {
        List<double> glDyXT = new List<double>();
        BoFang("起点进行选择线段");
        SelectionSet SelLine = SelectWithFilter("LINE", lbx);
        int SelLineCount = SelLine.Count;
        if (SelLineCount > 0)
        {
            BoFang("计算坐标个数");
            // The axis comes from the first line only. If it spans less in X than in Y, X (index
            // 0) is read; otherwise Y (index 1).
            int XYType = 1;
            PolylineEntity = SelLine[0];
            if (Math.Abs(PolylineEntity.StartPoint[0] - PolylineEntity.EndPoint[0])
                < Math.Abs(PolylineEntity.StartPoint[1] - PolylineEntity.EndPoint[1])) XYType = 0;
            for (int i = 0; i < SelLineCount; i++)
            {
                PolylineEntity = SelLine[i];
                glDyXT.Add(PolylineEntity.StartPoint[XYType]);
            }
            glDyXT.Sort();
            int SortJ = 0;
            // Only SortJ advances, and only when a value is kept. Each following value is compared
            // to the last kept one, not to the one just removed. With 0, 30, 80, 200 and gldyxt
            // 100, the list becomes 0, 200.
            for (int j = 0; SortJ < glDyXT.Count - 1; j++)
            {
                if (glDyXT[SortJ + 1] < glDyXT[SortJ] + gldyxt) glDyXT.RemoveAt(SortJ + 1);
                else SortJ++;
            }
            // The axis index is inserted after sorting, so it stays first and is never merged with
            // coordinates.
            glDyXT.Insert(0, XYType);
        }

        return glDyXT;
    }

    /// <summary>
    /// Each line length, minus zdkj and ydkj, goes through RoundToMultiple(…, 10). Every selected
    /// line is recolored, and the lengths are returned in sorted order.
    /// </summary>
    public List<int> PickLineLength(int zdkj, int ydkj, int color, int bzzg, string bhq, int bhh)
    {
        List<int> DyLens = new List<int>();
        BoFang("起点进行选择线段");
        SelectionSet SelLine = SelectWithFilter("LINE", "");
        int SelLineCount = SelLine.Count;
        if (SelLineCount > 0)
        {
            BoFang("计算坐标个数");
            string selectName = "X";
            PolylineEntity = SelLine[0];

            // Mostly vertical lines get one layer and are sorted by X; otherwise the other layer
            // is used and lines are sorted by Y.
            if (Math.Abs(PolylineEntity.StartPoint[0] - PolylineEntity.EndPoint[0])
                < Math.Abs(PolylineEntity.StartPoint[1] - PolylineEntity.EndPoint[1]))
            {
                AddLayer("钢筋竖线", 6);
            }
            else
            {
                selectName = "Y";
                AddLayer("钢筋横线", 4);
            }
            // Every label uses the first line's angle.
            double dimensionTextRadian = PolylineEntity.Angle;
            DataTable dt = new DataTable();
            dt.Columns.Add("X", typeof(double));
            dt.Columns.Add("Y", typeof(double));
            dt.Columns.Add("X2", typeof(double));
            dt.Columns.Add("Y2", typeof(double));
            dt.Columns.Add("L", typeof(int));
            for (int i = 0; i < SelLineCount; i++)
            {
                PolylineEntity = SelLine[i];
                DataRow dR = dt.NewRow();
                dR["X"] = PolylineEntity.StartPoint[0];
                dR["Y"] = PolylineEntity.StartPoint[1];
                dR["X2"] = PolylineEntity.EndPoint[0];
                dR["Y2"] = PolylineEntity.EndPoint[1];
                dR["L"] = RoundToMultiple(PolylineEntity.Length - zdkj - ydkj, 10);

                dt.Rows.Add(dR);
                PolylineEntity.Color = color;
            }

            dt.DefaultView.Sort = selectName + " asc";
            // The sorted view becomes a new table, and its columns are then read by index: 0 X, 1
            // Y, 2 X2, 3 Y2, 4 L.
            DataTable o = dt.DefaultView.ToTable();
            double[] pt = new double[3];
            for (int i = 0; i < o.Rows.Count; i++)
            {

                pt[0] = ((double)o.Rows[i][0] + (double)o.Rows[i][2]) / 2.0;
                pt[1] = ((double)o.Rows[i][1] + (double)o.Rows[i][3]) / 2.0;
                // Labels are numbered from bhh in sorted order. With bhq "A", bhh 1, i 0 and L
                // 2350, the text is "A12350" preceded by the prefix form "A1-D2350".
                DimensionText("", bhq + (bhh + i) + "-D" + (o.Rows[i][4].ToString()), pt, bzzg, dimensionTextRadian);
                DyLens.Add(Convert.ToInt32(o.Rows[i][4]));
            }
        }
        return DyLens;
    }
}

}
