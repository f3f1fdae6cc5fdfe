/*
 * Lets the user pick points in an Editor and turns them into SteelFenBu entities whose label gives
 * bar counts and lengths worked out from spacing values. SetValue must run first: it stores the
 * 板属性 settings and a numbering callback, and extracts up to two JB_2ZJ_JJ values from the JJB
 * text. Draw repeats Draw2 until it returns false. Each round collects four X points and two or
 * four Y points and passes them to DanXiang4 or DanXiang. These add at most one entity, which
 * Draw2 adds between StartRecord and EndRecord.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Grand;
using Snow;
namespace BasePlate
{
    class PingBanFenBuJinTool
    {
        /// <summary>
        /// Shared state written by SetValue and read by DanXiang and DanXiang4; GetHao is called
        /// once for each SteelFenBu built.
        /// </summary>
        static Func<string> GetHao = null;
        static 板属性 Setting = null;
        static JB_2ZJ_JJ? ZJ1 = null;
        static JB_2ZJ_JJ? ZJ2 = null;

        internal static void SetValue(板属性 st, Func<string> f)
        {
            Setting = st;
            GetHao = f;
            var x = Setting.JJB;
            // Both calls pass the same local by ref, so the second Extract works on whatever the
            // first leaves in x.
            ZJ1 = JB_2ZJ_JJ.Extract(ref x, true);
            ZJ2 = JB_2ZJ_JJ.Extract(ref x, false);
            // With no second value, the first one supplies the spacing for both directions.
            if(ZJ2.HasValue == false)
            {
                ZJ2 = ZJ1;
            }
        }

        internal static void Draw(Editor t)
        {
            // Without a first value there is no spacing, so the user is never prompted.
            if(ZJ1.HasValue == false)
            {
                return;
            }
            // All work happens in Draw2; the loop ends as soon as it returns false.
            do
            {

            } while (Draw2(t));
        }
        internal static bool Draw2(Editor t)
        {
            List<Point2d> X范围 = new List<Point2d>();
            List<Point2d> Y范围 = new List<Point2d>();
            // Each round takes a point and a second point picked relative to it, giving four
            // points; cancelling any prompt here ends the whole command.
            for (int i = 0; i < 2; i++)
            {
                PromptPointResult r = t.GetPoint("选择框中某行");
                if (r.Status != PromptStatus.OK)
                {
                    return false;
                }
                PromptPointResult r2 = t.GetPoint("选择第一列", r.Value);
                if (r2.Status != PromptStatus.OK)
                {
                    return false;
                }
                X范围.Add(r.Value.To2d());
                X范围.Add(r2.Value.To2d());
            }
            // Uses break rather than return, which keeps the points already gathered. Cancelling
            // anywhere in the second round leaves two points and selects the single-pair case.
            // Cancelling in the first round leaves none and ends the command.
            for (int i = 0; i < 2; i++)
            {
                PromptPointResult r = t.GetPoint("选择框中某列");
                if (r.Status != PromptStatus.OK)
                {
                    break;
                }
                PromptPointResult r2 = t.GetPoint("选择第一行", r.Value);
                if (r2.Status != PromptStatus.OK)
                {
                    break;
                }
                Y范围.Add(r.Value.To2d());
                Y范围.Add(r2.Value.To2d());
            }
            if (Y范围.Count < 2)
            {
                return false;
            }

            List<Entity> OS = new List<Entity>();
            if (Y范围.Count == 2)
            {
                DanXiang4(X范围, Y范围, OS);
            }
            else
            if (Y范围.Count == 4)
            {
                DanXiang(X范围, Y范围, OS);
            }

            // An empty result still returns true, so the user is prompted again.
            if (OS.Count == 0)
            {
                return true;
            }
            t.StartRecord();
            t.AddEntitys(OS);
            t.EndRecord();
            return true;
        }
        /// <summary>
        /// Projects every point onto the XPS[0]→XPS[1] direction and its normal, measured from
        /// XPS[0]. After sorting, entries 1 and 2 bound the middle span and entries 0 and 3 the
        /// outer edges. Example: X offsets 0, 300, 2300, 2600 give 长 = 2000 and a base point 1300
        /// along the direction. They also give 300 minus the start distance for both 总距1 and 总距1R.
        /// </summary>
        static void DanXiang(List<Point2d> XPS, List<Point2d> YPS, List<Entity> OS)
        {
            if (XPS.Count < 4 || YPS.Count < 4)
            {
                return;
            }

            var 方向 = (XPS[1] - XPS[0]).Normal();
            方向 *= Geometry.Reading(方向);
            var 法方向 = 方向.Rotate90();
            var 基点 = XPS[0];
            var X定位点 = new double[] { 0, 方向 * (XPS[1] - XPS[0]), 方向 * (XPS[2] - XPS[0]), 方向 * (XPS[3] - XPS[0]) }.OrderBy(v => v).ToArray();
            var Y定位点 = new double[] { 法方向 * (YPS[0] - XPS[0]), 法方向 * (YPS[1] - XPS[0]), 法方向 * (YPS[2] - XPS[0]), 法方向 * (YPS[3] - XPS[0]) }.OrderBy(v => v).ToArray();
            基点 += 方向 * (X定位点[1] + (X定位点[2] - X定位点[1]) / 2);
            基点 += 法方向 * (Y定位点[1] + (Y定位点[2] - Y定位点[1]) / 2);
            double 长 = X定位点[2] - X定位点[1];
            double 宽 = Y定位点[2] - Y定位点[1];
            // Middle spans under 50 in either direction produce nothing.
            if (长 < 50 || 宽 < 50)
            {
                return;
            }
            //搭接
            长 += Setting.分布连接 * 2;
            宽 += Setting.分布连接 * 2;
            //取整
            长 -= 板属性.取整(3, 长);
            宽 -= 板属性.取整(3, 宽);

            // The start distance comes from evaluating the 起步距 expression with the spacing as
            // input, truncated to int and made positive.
            int 起步1 = Math.Abs((int)Exp.Eval(Setting.起步距, false, "起步距", (double)ZJ1.Value.JJ));
            int 起步2 = Math.Abs((int)Exp.Eval(Setting.起步距, false, "起步距", (double)ZJ2.Value.JJ));
            int 总距1 = (int)(X定位点[1] - X定位点[0] - 起步1);
            int 总距1R = (int)(X定位点[3] - X定位点[2] - 起步1);
            int 总距2 = (int)(Y定位点[1] - Y定位点[0] - 起步2);
            int 总距2R = (int)(Y定位点[3] - Y定位点[2] - 起步2);
            int 根数宽 = 0;
            // Bars counted across the width use ZJ1's spacing, and those along the length use
            // ZJ2's; a side strip no wider than the spacing adds none.
            if (总距2 > ZJ1.Value.JJ)
            {
                根数宽 += Utility.GetSL(总距2, (int)ZJ1.Value.JJ, 0.3);
            }
            if (总距2R > ZJ1.Value.JJ)
            {
                根数宽 += Utility.GetSL(总距2R, (int)ZJ1.Value.JJ, 0.3);
            }
            int 根数长 = 0;
            if (总距1 > ZJ2.Value.JJ)
            {
                根数长 += Utility.GetSL(总距1, (int)ZJ2.Value.JJ, 0.3);
            }
            if (总距1R > ZJ2.Value.JJ)
            {
                根数长 += Utility.GetSL(总距1R, (int)ZJ2.Value.JJ, 0.3);
            }
            if (根数长 == 0 || 根数宽 == 0)
            {
                return;
            }
            // Pairs 根数宽 with 长 and 根数长 with 宽, each followed by its JBZJ1 text, joined by "+".
            string 标注 = 根数宽.ToString() +
                ZJ1.Value.JBZJ1.ToString() + "," + ((int)长).ToString() +
                "+" + 根数长.ToString() +
                ZJ2.Value.JBZJ1.ToString() + "," + ((int)宽).ToString();
            SteelFenBu ifx = new SteelFenBu(基点, 方向.Angle(), GetHao(), 标注);
            ifx.Layer = "钢筋分布筋";
            ifx.TextHeight1 = ifx.TextHeight2 = Setting.字高;
            OS.Add(ifx);
        }

        /// <summary>
        /// Handles the case with a single Y pair. The bar count is taken across the distance
        /// between those two points, less a start distance at each end, so the label carries one
        /// count and one length. The base point sits midway between the Y points and in the middle
        /// X span.
        /// </summary>
        static void DanXiang4(List<Point2d> XPS, List<Point2d> YPS, List<Entity> OS)
        {
            if (XPS.Count < 4 || YPS.Count < 2)
            {
                return;
            }
            var 方向 = (XPS[1] - XPS[0]).Normal();
            方向 *= Geometry.Reading(方向);
            var 法方向 = 方向.Rotate90();
            var 宽 = 法方向 * (YPS[0] - XPS[0]);
            var 宽2 = 法方向 * (YPS[1] - XPS[0]);
            var 宽中 = 宽 + (宽2 - 宽) / 2;
            var 基点 = XPS[0] + 法方向 * 宽中;
            var 长定位点 = new double[] { 0, 方向 * (XPS[1] - XPS[0]), 方向 * (XPS[2] - XPS[0]), 方向 * (XPS[3] - XPS[0]) }.OrderBy(v => v).ToArray();
            基点 += 方向 * (长定位点[1] + (长定位点[2] - 长定位点[1]) / 2);

            int 起步1 = Math.Abs((int)Exp.Eval(Setting.起步距, false, "起步距", (double)ZJ1.Value.JJ));
            // Example: Y points 1000 apart with a start distance of 50 leave 900; if ZJ1's spacing
            // exceeds that, nothing is drawn.
            int 总距1 = (int)Math.Abs(宽 - 宽2) - 起步1 * 2;
            if (总距1 < ZJ1.Value.JJ)
            {
                return;
            }
            double 长 = 长定位点[2] - 长定位点[1];
            if (长 < 50)
            {
                return;
            }
            长 += Setting.分布连接 * 2;
            //取整
            长 -= 板属性.取整(3, 长);
            int 根数长 = Utility.GetSL(总距1, (int)ZJ1.Value.JJ, 0.3);
            // Only a negative count is rejected; a count of zero still yields a label.
            if (根数长 < 0)
            {
                return;
            }
            string 标注 = 根数长.ToString() + ZJ1.Value.JBZJ1.ToString() + "," + ((int)长).ToString();

            SteelFenBu ifx = new SteelFenBu(基点, 方向.Angle(), GetHao(), 标注);
            ifx.Layer = "钢筋分布筋";
            ifx.TextHeight1 = ifx.TextHeight2 = Setting.字高;
            OS.Add(ifx);
        }
    }
}
