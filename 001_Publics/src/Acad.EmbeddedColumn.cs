/*
 * Reads embedded-column dimensions from the CAD drawing for three kinds of steel shape. Each
 * method takes its sizes either from corner points the user clicks (when boo is true, with extents
 * scaled by dybl) or by summing numeric values read from entities the user selects. Results go
 * back through ref parameters. gj2 is written only when a selected entity yields a value of zero
 * or below. TryPlay voice prompts come before each selection step.
 */
using System.Windows.Forms;
using System.Resources;
using System.Net.Sockets;
using System.Web;
using System.Web.Services;
using System.Xml.Serialization;
using ToCAD;
using System.Management;
using System.Speech.Synthesis;
using System.Runtime.CompilerServices;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Builds a section string in jiemian with the smaller dimension first. In click mode the
        /// first two points give a box, and an optional third point, measured against the
        /// upper-right corner, gives the second dimension. Example with dybl 1000: corners (0,0)
        /// and (0.6,0.4) give products 600 and 400 before RoundToMultiple, and jwchang is the
        /// larger of the two results.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void PickEmbeddedColumnSize_wg(ref string gj2, ref string jiemian, bool boo, float dybl)
        {
            int jwchang = 0;
            int jwkuan = 0;
            ToCAD.SelectionSet SS;
            int icount = 0;
            int num = 0;
            int num2 = 0;
            double[] leftBtm = null;
            double[] rightTop = null;
            double[] innerPt = null;
            int cx, cy;
            if (boo)
            {
                // Any exception while picking is swallowed, so a point the user did not pick stays
                // null and the checks below choose the mode or return with the refs untouched.
                try
                {
                    leftBtm = ClickSelectPoint("选择混凝土柱左下角点:");
                    rightTop = ClickSelectPoint(leftBtm, "选择混凝土柱右上角点:");
                    innerPt = ClickSelectPoint(rightTop, LookupStrings.ResourceStrings.pADXAEF8bD(15138));
                }
                catch
                {
                }
                if (leftBtm == null || rightTop == null) return;
                // With a third point, both dimensions take the larger axis extent. Without it, the
                // x extent becomes jwchang and the y extent jwkuan, so either may be the larger.
                if (innerPt != null)
                {
                    cx = RoundToMultiple(AbsoluteValue(leftBtm[0] - rightTop[0]) * dybl, 5);
                    cy = RoundToMultiple(AbsoluteValue(leftBtm[1] - rightTop[1]) * dybl, 5);
                    jwchang = MaxInt(cx, cy);
                    cx = RoundToMultiple(AbsoluteValue(innerPt[0] - rightTop[0]) * dybl, 5);
                    cy = RoundToMultiple(AbsoluteValue(innerPt[1] - rightTop[1]) * dybl, 5);
                    jwkuan = MaxInt(cx, cy);
                }
                else
                {
                    jwchang = RoundToMultiple(AbsoluteValue(leftBtm[0] - rightTop[0]) * dybl, 5);
                    jwkuan = RoundToMultiple(AbsoluteValue(leftBtm[1] - rightTop[1]) * dybl, 5);
                }
            }
            else
            {
                TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(14972));
                SS = (ToCAD.SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(14986), "");
                icount = GetSelectionCount(SS);
                for (num = 0; num < icount; num++)
                {
                    // Each value is rounded, cast to int and summed with no sign check, unlike the
                    // values in the second selection.
                    jwchang += (int)RoundValue(ReadEntityValue((ToCAD.Entity)GetSelectionItem(SS, num)));
                }
                TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(15030));
                SS = (ToCAD.SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(15044), "");
                icount = GetSelectionCount(SS);
                for (num = 0; num < icount; num++)
                {
                    num2 = (int)RoundValue(ReadEntityValue((ToCAD.Entity)GetSelectionItem(SS, num)));
                    // A non-positive value does not reduce jwkuan; it marks gj2 as rectangular
                    // rebar instead.
                    if (num2 <= 0)
                    {
                        gj2 = "矩形钢筋";
                    }
                    else
                    {
                        jwkuan += num2;
                    }
                }
            }
            // Equal sizes take this branch, and the two orders use different resource separators
            // between the numbers.
            if (jwchang <= jwkuan)
            {
                jiemian = (string)ConcatThree2(jwchang, LookupStrings.ResourceStrings.pADXAEF8bD(15166), jwkuan);
            }
            else
            {
                jiemian = (string)ConcatThree2(jwkuan, LookupStrings.ResourceStrings.pADXAEF8bD(15160), jwchang);
            }
        }

        /// <summary>
        /// Collects up to 20 two-point boxes and adds the larger extent of each into Xcc, then
        /// divides Xcc by the number of boxes, so the incoming Xcc is folded into the average.
        /// Example: Xcc 0 and boxes with larger extents 400 and 600 give 1000 / 2 = 500. lx changes
        /// only the first prompt.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void PickEmbeddedColumnSize_ng(ref string gj2, ref int Xcc, ref int Ycc, ref int gs, int lx, bool boo, float dybl)
        {
            int icount = 0;
            int i = 0;
            double[] leftBtm;
            double[] rightTop;
            double cuwd = 0, cudp = 0;
            int cx, cy;
            int count;
            int value;
            ToCAD.SelectionSet SS;
            while (i < 20)
            {
                // An exception from either pick ends the loop, which lets the user stop early;
                // boxes already taken are kept.
                try
                {
                    string prompt;
                    if (lx != 4) prompt = "选择混凝土柱的左下角点:";
                    else prompt = "请选含混凝土柱截面的区域左下角点:";
                    double[] startPt = (double[])GetPointFromString(prompt);
                    TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(15206));
                    double[] endPt = (double[])GetPointWithPrompt(startPt, "");
                    TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(15218));
                    cuwd = AbsoluteValue(startPt[0] - endPt[0]);
                    cudp = AbsoluteValue(startPt[1] - endPt[1]);
                    // The cast truncates each extent before it is added, and no dybl scaling
                    // applies here, unlike Ycc in click mode.
                    Xcc = Xcc + (int)MaxDouble(cuwd, cudp);
                    icount++;
                    double[] rpt = new double[4];
                    rpt[0] = startPt[0];
                    rpt[1] = startPt[1];
                    rpt[2] = endPt[0];
                    rpt[3] = endPt[1];
                    // The four values are the two corner coordinates, drawn as a marker of the
                    // picked box.
                    DrawPolyLine("", rpt, 30f, -1, -1f);
                }
                catch
                {
                    break;
                }
                i = i + 1;
            }
            // Returning here avoids a division by zero and leaves Xcc, Ycc and gs unchanged.
            if (icount == 0) return;
            Xcc = Xcc / icount;
            // gs never shrinks; it takes the box count only when that count exceeds the incoming
            // value.
            if (icount > gs) gs = icount;
            if (boo)
            {
                leftBtm = ClickSelectPoint(LookupStrings.ResourceStrings.pADXAEF8bD(15292));
                rightTop = ClickSelectPoint(leftBtm, LookupStrings.ResourceStrings.pADXAEF8bD(15314));
                if (leftBtm == null || rightTop == null) return;
                cx = RoundToMultiple(AbsoluteValue(leftBtm[0] - rightTop[0]) * dybl, 5);
                cy = RoundToMultiple(AbsoluteValue(leftBtm[1] - rightTop[1]) * dybl, 5);
                // Click mode replaces Ycc, whereas selection mode below adds to the incoming Ycc.
                Ycc = MaxInt(cx, cy);
            }
            else
            {
                TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(15230));
                SS = (ToCAD.SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(15242), "");
                count = GetSelectionCount(SS);
                for (int j = 0; j < count; j++)
                {
                    value = (int)RoundValue(ReadEntityValue((ToCAD.Entity)GetSelectionItem(SS, j)));
                    if (value <= 0)
                    {
                        gj2 = LookupStrings.ResourceStrings.pADXAEF8bD(15286);
                    }
                    else
                    {
                        Ycc = Ycc + value;
                    }
                }
            }
        }

        /// <summary>
        /// Recolors each entity in the first selection to color and adds the selection count to gs.
        /// It then gets cd either from a clicked box or from summed entity values.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void PickEmbeddedColumnSize_lg(ref string gj2, ref int cd, ref int gs, int color, bool boo, float dybl)
        {
            ToCAD.SelectionSet ss0;
            int icount0 = 0;
            int cudp = 0;
            double[] leftBtm, rightTop;

            TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(15336));
            ss0 = (ToCAD.SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(15348), "");
            icount0 = GetSelectionCount(ss0);
            for (int i1 = 0; i1 < icount0; i1++)
            {
                SetEntityColor(GetSelectionItem(ss0, i1), color);
                gs = gs + 1;
            }

            if (boo)
            {
                leftBtm = ClickSelectPoint("选择混凝土柱左下角点:");
                rightTop = ClickSelectPoint(leftBtm, "选择混凝土柱右上角点:");
                // This return happens after gs has already been increased and the entities
                // recolored, so those effects remain.
                if (leftBtm == null || rightTop == null) return;
                int cx = RoundToMultiple(AbsoluteValue(leftBtm[0] - rightTop[0]) * dybl, 5);
                int cy = RoundToMultiple(AbsoluteValue(leftBtm[1] - rightTop[1]) * dybl, 5);
                cd = MaxInt(cx, cy);
            }
            else
            {
                TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(15382));
                ss0 = (ToCAD.SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(15394), "");
                icount0 = GetSelectionCount(ss0);
                for (int i1 = 0; i1 < icount0; i1++)
                {
                    cudp = (int)RoundValue(ReadEntityValue((ToCAD.Entity)GetSelectionItem(ss0, i1)));
                    if (cudp <= 0)
                    {
                        gj2 = "矩形钢筋";
                    }
                    else
                    {
                        // cd accumulates onto its incoming value; only click mode overwrites it.
                        cd = cd + cudp;
                    }
                }
            }
        }
    }
}
