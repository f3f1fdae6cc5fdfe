/*
 * Collects bar-shape geometry and labels from two user selections in the drawing and returns them
 * as one ArrayList whose entries are read by position. PickShape_Info first reads lines and
 * shapes: it records their points, the bend angles and a bend weight, and segment lengths as text.
 * When no shape has a thickness in the accepted range, it also reads text entities as labels. A
 * second selection of texts is then split into a prefix, one captured value and the remaining
 * text. AngleBetween gives the angle at each vertex.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using ToCAD;
using System.Runtime.CompilerServices;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Returns thirteen entries in a fixed order, from objs first to num last, so callers
        /// depend on that order. height and num are passed through unchanged, except that height ==
        /// 0 selects a different prefix pattern. Picked shapes and label texts take the given
        /// color, but lines do not.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public ArrayList PickShape_Info(int height, int num, int color)
        {
            ArrayList output = new ArrayList();
            List<double[]> objs = new List<double[]>();
            List<double[]> coords = new List<double[]>();
            List<string> texts = new List<string>();
            double textHeight = 0d;
            List<int[]> objAngles = new List<int[]>();
            float bendWeight = 0f;
            string thickness = "";
            // Once this is true, later shapes are not checked for thickness and the label pass
            // below is skipped.
            bool hasThickness = false;

            TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(17276));
            SelectionSet sel = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(17290), "");
            int j, count = GetSelectionCount(sel);

            for (j = 0; j < count; j++)
            {
                if (AreStringsEqual(GetObjectName(GetSelectionItem(sel, j)), LookupStrings.ResourceStrings.pADXAEF8bD(17334)))
                {
                    // This overwrites the shared PolylineEntity field. A line is stored as four
                    // values: start x,y, then end x,y.
                    PolylineEntity = (Entity)GetSelectionItem(sel, j);
                    double[] line = new double[4];
                    line[0] = ((double[])GetStartPoint(PolylineEntity))[0];
                    line[1] = ((double[])GetStartPoint(PolylineEntity))[1];
                    line[2] = ((double[])GetEndPoint(PolylineEntity))[0];
                    line[3] = ((double[])GetEndPoint(PolylineEntity))[1];
                    objs.Add(line);
                    continue;
                }

                if (!AreStringsEqual(GetObjectName(GetSelectionItem(sel, j)), LookupStrings.ResourceStrings.pADXAEF8bD(17354)))
                    continue;

                Entity shape = (Entity)GetSelectionItem(sel, j);
                // If reading the width or thickness fails, the error is swallowed and the shape is
                // still processed without a thickness.
                try
                {
                    // Only the first shape with a constant width strictly between 20 and 30 and a
                    // thickness strictly between 999 and 99999 supplies the thickness string.
                    if (!hasThickness && GetConstantWidth(shape) > 20d && GetConstantWidth(shape) < 30d
                        && GetThickness(shape) > 999d && GetThickness(shape) < 99999d)
                    {
                        thickness = (string)ToStringValue2(RoundValue(GetThickness(shape), 0));
                        hasThickness = true;
                    }
                }
                catch
                {
                }

                double[] coord;
                // Closed shapes repeat their first point so the closing segment is included. For
                // example, a closed square of 8 values becomes 10, which gives four lengths and
                // three angles.
                if (IsClosed(shape))
                {
                    double[] clValue = (double[])GetCoordinates(shape);
                    coord = new double[clValue.Length + 2];
                    CopyArrayTo(clValue, coord, 0);
                    coord[clValue.Length] = clValue[0];
                    coord[clValue.Length + 1] = clValue[1];
                }
                else
                {
                    coord = (double[])GetCoordinates(shape);
                }
                objs.Add(coord);

                int[] angles = null;
                // At least three points (six values) are needed. There is one angle per interior
                // vertex, so 8 values give 2 angles. Shapes with fewer points add null, so
                // objAngles holds one entry per shape.
                if (coord.Length > 5)
                {
                    angles = new int[(coord.Length - 4) / 2];
                    double[] p1 = new double[3];
                    double[] p2 = new double[3];
                    double[] p3 = new double[3];
                    int idx = 0;
                    for (int i = 0; i < coord.Length - 5; i += 2)
                    {
                        p1[0] = coord[i];
                        p1[1] = coord[i + 1];
                        p2[0] = coord[i + 2];
                        p2[1] = coord[i + 3];
                        p3[0] = coord[i + 4];
                        p3[1] = coord[i + 5];
                        double angle = AngleBetween(AngleBetweenVectors(p1, p2), AngleBetweenVectors(p2, p3));
                        // dev measures how far the vertex departs from a straight run of π. A
                        // deviation of about 22.5° to 67.5° adds 0.5, and 67.5° up to about 90°
                        // adds 2. Any other deviation adds nothing.
                        double dev = AbsoluteValue(angle - 3.14159);
                        if (dev > 0.393 && dev < 1.178)
                            bendWeight += 0.5f;
                        else if (dev >= 1.178 && dev < 1.571)
                            bendWeight += 2f;
                        // Converts the radian angle to degrees before passing it to
                        // RoundToMultiple with 5.
                        angles[idx] = RoundToMultiple(angle / Math.PI * 180d, 5);
                        idx++;
                    }
                }
                objAngles.Add(angles);

                double dx = 0d, dy = 0d, dist;
                // Produces one length string per consecutive pair of x,y points.
                for (int i = 0; i < coord.Length - 3; i += 2)
                {
                    dx = AbsoluteValue(coord[i + 2] - coord[i]);
                    dy = AbsoluteValue(coord[i + 3] - coord[i + 1]);
                    dist = SquareRoot(dx * dx + dy * dy);
                    texts.Add((string)ToStringValue2(RoundToMultiple(dist, 5)));
                }

                SetEntityColor(GetSelectionItem(sel, j), color);
            }

            // Text entities are read as labels only when no shape supplied a thickness. Their
            // insertion points go into coords.
            if (!hasThickness)
            {
                List<string> labels = new List<string>();
                bool hasMark = false;
                for (j = 0; j < count; j++)
                {
                    if (!AreStringsEqual(GetObjectName(GetSelectionItem(sel, j)), LookupStrings.ResourceStrings.pADXAEF8bD(17382)))
                        continue;

                    currentEntity = (Entity)GetSelectionItem(sel, j);
                    coords.Add((double[])GetInsertionPoint(currentEntity));
                    labels.Add((string)TrimString(GetTextString(currentEntity)));
                    if (StringContains(TrimString(GetTextString(currentEntity)), LookupStrings.ResourceStrings.pADXAEF8bD(17402)))
                        hasMark = true;
                    // The height is taken from the first label whose height is non-zero.
                    if (textHeight == 0d)
                        textHeight = GetEntityHeight(currentEntity);
                    SetEntityColor(GetSelectionItem(sel, j), color);
                }

                // Labels replace the computed segment lengths only if at least one label contains
                // the mark string. Otherwise the lengths are kept, although coords is still
                // filled.
                if (GetStringCount(labels) > 0 && hasMark)
                    texts = labels;
            }

            string prefix = "", captured = "", rest = "";
            // The second prompt runs only if the first selection held items of any kind.
            if (count > 0)
            {
                TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(17408));
                sel = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(17434), "");
                for (j = 0; j < GetSelectionCount(sel); j++)
                {
                    currentEntity = (Entity)GetSelectionItem(sel, j);
                    string txt = (string)TrimString(GetTextString(currentEntity));
                    txt = ComposeFileName(txt, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);

                    string pattern = LookupStrings.ResourceStrings.pADXAEF8bD(17446);
                    if (height == 0)
                        pattern = LookupStrings.ResourceStrings.pADXAEF8bD(17460);

                    // Only the first two selected texts can feed the prefix, and each adds its
                    // first space-separated token.
                    if (j < 2 && RegexIsMatch(txt, pattern))
                    {
                        prefix = (string)ConcatStrings2(prefix, ((object[])SplitString(txt, new char[] { ' ' }))[0]);
                        continue;
                    }

                    pattern = LookupStrings.ResourceStrings.pADXAEF8bD(17514);
                    // Only the first text matching the capture pattern is captured. Later matching
                    // texts fall through to rest.
                    if (AreStringsEqual(captured, "") && RegexIsMatch(txt, pattern))
                    {
                        Match match = (Match)RegexMatch(txt, pattern);
                        captured = (string)GetCaptureValue(match);
                    }
                    else
                    {
                        // Remaining texts are concatenated with no separator.
                        rest = (string)ConcatStrings2(rest, txt);
                    }
                }
            }

            AddToList(output, objs);
            AddToList(output, coords);
            AddToList(output, texts);
            AddToList(output, textHeight);
            AddToList(output, objAngles);
            AddToList(output, bendWeight);
            AddToList(output, height);
            AddToList(output, prefix);
            AddToList(output, captured);
            AddToList(output, rest);
            AddToList(output, thickness);
            // This entry is empty when a thickness was found and holds a fixed resource string
            // otherwise.
            AddToList(output, hasThickness ? "" : LookupStrings.ResourceStrings.pADXAEF8bD(17646));
            AddToList(output, num);
            return output;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private double AngleBetween(double first, double second)
        {
            // Folds the difference into a single unsigned angle. For example, equal inputs give π,
            // a straight run. Inputs of 0 and π/2 give 3π/2, which wraps to -π/2 and returns π/2,
            // a right-angle bend.
            double turn;
            turn = AbsoluteValue(Math.PI - first + second);
            if (turn > Math.PI)
                turn -= 6.283185307179586;
            return AbsoluteValue(turn);
        }
    }
}
