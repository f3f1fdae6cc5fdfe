/*
 * Text and drawing tools for a CAD session, each run as its own interactive command. One removes a
 * text object when it repeats a neighbour's string at nearly the same spot, one moves text on a
 * chosen layer onto one of two layers by rotation, and one draws evenly spaced marker polylines
 * between two picked points. A private helper places rotated text midway between two points. All
 * of them hold the object they are working on in the shared currentEntity field, so none of them
 * relies on what another left there.
 */
using System;
using System.Data;
using System.Drawing;
using System.Runtime.CompilerServices;
using ToCAD;



namespace Publics
{
      public partial class Acad:Methods
      {
            //去除重叠文字
           [MethodImpl(MethodImplOptions.NoInlining)]
           public int ShanChuChongDieWenZi()
           {
               int num = 0;
               DataTable dt = new DataTable();
               // The working table has one string column and three int columns, so each picked
               // object's text, position and selection index can be sorted together.
               AddColumn(GetTableColumns(dt), LookupStrings.ResourceStrings.pADXAEF8bD(6856), typeof(string));
               AddColumn(GetTableColumns(dt), LookupStrings.ResourceStrings.pADXAEF8bD(6868), typeof(int));
               AddColumn(GetTableColumns(dt), LookupStrings.ResourceStrings.pADXAEF8bD(6882), typeof(int));
               AddColumn(GetTableColumns(dt), LookupStrings.ResourceStrings.pADXAEF8bD(6896), typeof(int));
               SelectionSet impliedSelection = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(6904), "");
               int pickCount = GetSelectionCount(impliedSelection);
               int i;
               // Row i stores i itself, so a row still points back to its object in the selection
               // set after the table is sorted.
               for (i = 0; i < pickCount; i++)
               {
                   currentEntity = (Entity)GetSelectionItem(impliedSelection, i);
                   DataRow rw = (DataRow)NewTableRow(dt);
                   SetRowValue(rw, LookupStrings.ResourceStrings.pADXAEF8bD(6916), TrimString(GetTextString(currentEntity)));
                   double[] stP = (double[])GetInsertionPoint(currentEntity);
                   SetRowValue(rw, LookupStrings.ResourceStrings.pADXAEF8bD(6928), stP[0]);
                   SetRowValue(rw, LookupStrings.ResourceStrings.pADXAEF8bD(6942), stP[1]);
                   SetRowValue(rw, LookupStrings.ResourceStrings.pADXAEF8bD(6956), i);
                   AddRow(GetTableRows(dt), rw);
               }
               // The tolerance is half the height of the last object read, in whole units: a
               // height of 5 gives 5 / 2 = 2, so the test box runs from x-2 up to but not
               // including x+2. Any height under 2 gives r = 0, an empty box that contains no
               // point, so nothing is deleted.
               int r = (int)GetEntityHeight(currentEntity) / 2;
               SetViewSort(GetDefaultView(dt), LookupStrings.ResourceStrings.pADXAEF8bD(6964));
               // Copying the sorted view gives a table whose row order follows the sort, so the
               // loop below can compare neighbours.
               DataTable dt1 = (DataTable)ToTable2(GetDefaultView(dt));
               // Walks from the last row down to row 1, comparing each row only with the one just
               // before it, so only repeats that end up next to each other after sorting are
               // found.
               for (i = GetCollectionCount(GetTableRows(dt1)) - 1; i > 0; i--)
               {
                   object row = GetRowAt(GetTableRows(dt1), i);
                   object previousRow = GetRowAt(GetTableRows(dt1), i - 1);
                   bool reU = AreStringsEqual2(GetRowValue(row, LookupStrings.ResourceStrings.pADXAEF8bD(7024)).ToString(), GetRowValue(previousRow, LookupStrings.ResourceStrings.pADXAEF8bD(7036)).ToString());
                   if (!reU)
                   {
                       continue;
                   }
                   // Square of side 2r centred on this row's stored point; the earlier row counts
                   // as overlapping only if its point falls inside.
                   Rectangle rec = new Rectangle((int)GetRowValue(row, LookupStrings.ResourceStrings.pADXAEF8bD(7048)) - r, (int)GetRowValue(row, LookupStrings.ResourceStrings.pADXAEF8bD(7062)) - r, r * 2, r * 2);
                   if (!rec.Contains((int)GetRowValue(previousRow, LookupStrings.ResourceStrings.pADXAEF8bD(7076)), (int)GetRowValue(previousRow, LookupStrings.ResourceStrings.pADXAEF8bD(7090))))
                   {
                       continue;
                   }
                   // Deletes through the stored original index, not the row position, because
                   // sorting has reordered the rows.
                   DeleteEntity(GetSelectionItem(impliedSelection, (int)GetRowValue(row, LookupStrings.ResourceStrings.pADXAEF8bD(7104))));
                   num++;
               }
               return num;
           }
           //图层拆分
           [MethodImpl(MethodImplOptions.NoInlining)]
           public void LayerSplit()
           {
               // An empty layer name marks a failed pick, so the loop asks again until a pick
               // yields a non-empty layer; any exception from the pick is swallowed and treated
               // the same way.
               string text = "";
               bool flag;
               do
               {
                   try
                   {
                       currentEntity = (Entity)GetEntityByName("选择要拆分的对象");
                       text = GetEntityLayer(currentEntity).ToString();
                   }
                   catch
                   {
                   }
                   flag = AreStringsEqual(text, "");
               }
               while (flag);
               TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(7130));
               // The set is fetched with "TEXT" and the picked layer name; if it comes back null,
               // nothing is moved and no layers are created.
               SelectionSet selectionSet = (SelectionSet)LookupValue("TEXT", text);
               if (selectionSet == null)
               {
                   return;
               }
               AddLayer(LookupStrings.ResourceStrings.pADXAEF8bD(7154), 2);
               AddLayer(LookupStrings.ResourceStrings.pADXAEF8bD(7172), 3);
               for (int num = 0; num < GetSelectionCount(selectionSet); num++)
               {
                   currentEntity = (Entity)GetSelectionItem(selectionSet, num);
                   // Only a rotation in the inclusive range 1.5 to 1.571 goes to the first layer;
                   // any other rotation, including 0, goes to the second.
                   if (GetRotation(currentEntity) >= 1.5 && !(GetRotation(currentEntity) > 1.571))
                   {
                       SetEntityLayer(currentEntity, LookupStrings.ResourceStrings.pADXAEF8bD(7208));
                   }
                   else
                   {
                       SetEntityLayer(currentEntity, LookupStrings.ResourceStrings.pADXAEF8bD(7190));
                   }
               }
           }
           //零至左补进
           [MethodImpl(MethodImplOptions.NoInlining)]
           public void LingZhiZuoBuJin()
           {
               double[] stPnt;
               double[] edPnt;
               double[] proPnt = new double[6];
               string[] strs = new string[2];
               strs[0] = "直线";
               strs[1] = "块";
               // Any reply below 10 is replaced by the default 35, so each end always keeps a
               // margin of at least 10.
               int startX = PromptInputNumber("文字轮廓框起始x距离=", 35);
               if (startX < 10)
               {
                   startX = 35;
               }
               // Up to 99 rounds, each asking for two point pairs; any exception, from a pick or
               // from parsing, ends the whole command.
               for (int i = 1; i < 100; i++)
               {
                   try
                   {
                       for (int j = 0; j < 2; j++)
                       {
                           stPnt = ClickSelectPoint((string)ConcatStrings(LookupStrings.ResourceStrings.pADXAEF8bD(7288), strs[j], LookupStrings.ResourceStrings.pADXAEF8bD(7300)));
                           edPnt = ClickSelectPoint(stPnt, "");
                           double xdis = AbsoluteValue(edPnt[0] - stPnt[0]);//间距
                           double ydis = AbsoluteValue(edPnt[1] - stPnt[1]);
                           double dis = 0.0;
                           int num = 0;
                           // The larger of the two spans sets the direction: num = 1 spaces the
                           // lines along x, otherwise along y.
                           if (xdis > ydis)
                           {
                               dis = xdis;
                               num = 1;
                           }
                           else
                           {
                               dis = ydis;
                           }
                           string _tc = PickText((string)ConcatStrings(LookupStrings.ResourceStrings.pADXAEF8bD(7308), strs[j], LookupStrings.ResourceStrings.pADXAEF8bD(7320)), GlobalSetup.SegmentCount);
                           if (!AreStringsEqual(_tc, ""))
                           {
                               _tc = ComposeFileName(_tc, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
                           }
                           else
                           {
                               _tc = PromptInputString(LookupStrings.ResourceStrings.pADXAEF8bD(7332), LookupStrings.ResourceStrings.pADXAEF8bD(7358));
                           }
                           float textHeight = ParseFloatValue(_tc);
                           int textCount = ParseNumberSequence(_tc);
                           // Example: dis 1000, startX 35, height 10, count 5 gives (1000 - 70 -
                           // 10) / 4 = 230, so lines fall 40, 270, 500, 730 and 960 from the first
                           // point. A count of 1 divides by 1, and a count of 0 draws nothing.
                           double xoff = (dis - startX * 2 - textHeight) / (textCount > 1 ? textCount - 1 : 1);
                           for (int k = 0; k < textCount; k++)
                           {
                               // Each line runs through three points across the spacing direction,
                               // from 500 below to 500 above the first point's other coordinate; j
                               // + 5 gives the two passes different values for that argument.
                               if (num != 0)
                               {
                                   proPnt[0] = stPnt[0] + (startX + textHeight / 2f + xoff * k);
                                   proPnt[1] = stPnt[1] - 500.0;
                                   proPnt[2] = proPnt[0];
                                   proPnt[3] = stPnt[1];
                                   proPnt[4] = proPnt[0];
                                   proPnt[5] = stPnt[1] + 500.0;
                               }
                               else
                               {
                                   proPnt[0] = stPnt[0] - 500.0;
                                   proPnt[1] = stPnt[1] + (startX + textHeight / 2f + xoff * k);
                                   proPnt[2] = stPnt[0];
                                   proPnt[3] = proPnt[1];
                                   proPnt[4] = stPnt[0] + 500.0;
                                   proPnt[5] = proPnt[1];
                               }
                               DrawPolyLine("", proPnt, textHeight, j + 5, -1f);
                           }
                       }
                   }
                   catch
                   {
                       return;
                   }
               }
           }
       [MethodImpl(MethodImplOptions.NoInlining)]
       private void DrawLabelBetweenPoints(string _tc, double[] hfSt, double[] edPnt, double _log)
       {
           double[] vertice = new double[3];
           // The angle of the line between the two points is used both to shift the insertion
           // point and to rotate the text to match that line.
           double run = AngleBetweenVectors(hfSt, edPnt);
           int num = GetStringLength(_tc.ToString());
           vertice[0] = (hfSt[0] + edPnt[0]) / 2.0;
           vertice[1] = (hfSt[1] + edPnt[1]) / 2.0;
           // The shift grows with the text size and the character count: 4 characters at size 10
           // give offsets of 2.5 and 12.
           vertice = OffsetPointByAngle(vertice, run, _log * 0.25, num * _log * 0.3);
           currentEntity = (Entity)AddText(_tc ?? "", vertice, _log);
           RotateEntity(currentEntity, vertice, run);
       }
     }
}
