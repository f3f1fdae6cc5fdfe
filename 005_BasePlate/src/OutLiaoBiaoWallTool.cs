/*
 * Builds bar schedules for selected framed walls. Draw lets the user pick WallGrap and
 * WallGrapPoint entities, records each one with RevokeModify while turning it white, and passes
 * both lists to FenXi. FenXi groups the walls by Name, takes the point bar data that each wall
 * intersects, merges the schedules of each group, tags the first entry with the group name and
 * writes everything through JianTu.WriteJianTuList.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Snow;
using Grand;

namespace BasePlate
{
    static class OutLiaoBiaoWallTool
    {
        internal static void Draw(Editor t)
        {
            var pr = t.SelectEntityS("鼠标单击或拖至窗口选选择要统计的墙体框架墙体", (e) => { return (e is WallGrapPoint || e is WallGrap); });
            if (pr.Status != PromptStatus.OK) return;
            List<WallGrap> WS = new List<WallGrap>(); List<WallGrapPoint> PS = new List<WallGrapPoint>();
            t.StartRecord();
            for (int i = 0; i < pr.Value.Length; i++)
            {
                if (pr.Value[i] is WallGrap) WS.Add((WallGrap)pr.Value[i]);
                else if (pr.Value[i] is WallGrapPoint) PS.Add((WallGrapPoint)pr.Value[i]);
                t.AddRecord(new RevokeModify(pr.Value[i]));
                pr.Value[i].Color = Color.White;
            }
            t.EndRecord();
            FenXi(WS, PS);
        }
        static void FenXi(List<WallGrap> WS, List<WallGrapPoint> PS)
        {
            // Without walls nothing is written, even if points were selected.
            if (WS.Count == 0) return;
            List<List<WallGrapPoint.LIJIN_DATA>> JDS = new List<List<WallGrapPoint.LIJIN_DATA>>();
            // JDS[i] holds the bar data of PS[i]; an item is removed once it matches a wall, so it
            // is counted for that wall only.
            for (int i = 0; i < PS.Count; i++)
            {
                JDS.Add(new List<WallGrapPoint.LIJIN_DATA>());
                PS[i].GetJinData(JDS[i]);
            }
            List<Object> ls = new List<Object>();
            // Sorting by Utility.MCompare places walls with equal names next to each other and
            // fixes the order of the groups.
            WS.Sort((t1, t2) => { if (Utility.MCompare(t1.Name, t2.Name)) return 1; if (Utility.MCompare(t2.Name, t1.Name)) return -1; return 0; });
            while (WS.Count > 0)
            {
                String name = WS[0].Name;
                List<WallGrap> WW = WS.Where(q => q.Name == name).ToList();
                WS.RemoveAll(q => q.Name == name);
                // A name shared by several walls gets the count appended; e.g. three walls named
                // Q1 become "Q1  3/2".
                if (WW.Count > 1)
                { 
                    name += "  "+WW.Count+"/2";
                }
                List<Object> LBs = new List<object>(), JBs = new List<object>(), BGs = new List<object>();
                for (int i = 0; i < WW.Count; i++)
                {
                    List<SegmentLine2d> wl = new List<SegmentLine2d>();
                    for (int j = 0; j < PS.Count; j++)
                    {
                        // For this wall, wl collects the segments that Intersect reports across
                        // all points, and GetLiaoBiao_2 then uses them.
                        if (WW[i].Intersect(PS[j], wl) == true)
                        {
                            for (int w = 0; w < JDS[j].Count; w++)
                            {
                                if (WW[i].Intersect(JDS[j][w]))
                                {
                                    JBs.Add(JDS[j][w].JTU);
                                    // The index steps back so the item that moves into the removed
                                    // slot is not skipped.
                                    JDS[j].RemoveAt(w--);
                                }
                            }
                        }
                    }
                    WW[i].GetLiaoBiao_1(LBs);
                    WW[i].GetLiaoBiao_2(BGs,wl);
                }
                LBs = JianTu.MergeJianTu(LBs);
                JBs = JianTu.MergeJianTu(JBs);
                BGs = JianTu.MergeJianTu(BGs);
                // The group name goes only on the first non-empty list, in the order LBs, JBs,
                // BGs; a BGs entry is a string array, and its first cell holds the name.
                if (name != "" && LBs.Count > 0)
                {
                    ((JianTu)LBs[0]).BH = name;
                    name = "";
                }
                if (name != "" && JBs.Count > 0)
                {
                    ((JianTu)JBs[0]).BH = name;
                    name = "";
                }
                if (name != "" && BGs.Count > 0)
                {
                    ((String[])BGs[0])[0] = name;
                    name = "";
                }
                if (LBs != null) ls.AddRange(LBs);
                if (JBs != null) ls.AddRange(JBs);
                if (BGs != null) ls.AddRange(BGs);
            }
            JianTu.WriteJianTuList(ls);
        }
    }
}
