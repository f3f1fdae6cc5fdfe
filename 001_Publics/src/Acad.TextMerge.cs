/*
 * Merges pairs of text entities from a selection set into one. Texts matching reg1 form a primary
 * list, and texts matching only reg2 form a candidate list. For each primary, the first candidate
 * with the same truncated rotation whose insertion point lies in a rectangle sized from the
 * primary's text height is merged with it. The first character of geshi picks which entity keeps
 * the merged text, the rest is the text template, and the other entity is deleted. progressBar1
 * and label1 report progress through the primary list.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using Microsoft.Win32;
using ToCAD;
using System.Management;
using System.Drawing;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// juxing must equal one of the layout strings for the orientation branch taken, or the
        /// rectangle is not rebuilt for that pair.
        /// </summary>
        public void PlaceLabelsInSelection(ProgressBar progressBar1, Label label1, string reg1, string reg2, string juxing, string geshi)
        {
            TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(9854));

            SelectionSet ss = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(9866), "");

            ArrayList v = new ArrayList();
            ArrayList h = new ArrayList();

            int q;

            for (q = 0; q < GetSelectionCount(ss); q = q + 1)
            {
                currentEntity = (Entity)GetSelectionItem(ss, q);
                // reg2 is tested only when reg1 fails, so an entity matching both goes into the
                // primary list only.
                if (RegexIsMatch(GetTextString(currentEntity), reg1) == true)
                {
                    AddToList(v, GetSelectionItem(ss, q));
                }
                else
                {
                    if (RegexIsMatch(GetTextString(currentEntity), reg2) == true)
                    {
                        AddToList(h, GetSelectionItem(ss, q));
                    }
                }
            }

            string firstChar;

            // geshi is split here: its first character is kept as the selector, and only the
            // remainder is used as the template.
            firstChar = (string)SubstringRange(geshi, 0, 1);
            geshi = (string)SubstringFrom(geshi, 1);

            // The bar counts primary texts, and it advances once per primary even when that item
            // throws.
            SetProgressMaximum(progressBar1, GetListCount(v));
            SetProgressValue(progressBar1, 0);

            // One rectangle is shared by all pairs. It starts zero-sized, and Contains is false
            // for a zero-width rectangle. When no layout string matches, it keeps the bounds from
            // an earlier pair.
            System.Drawing.Rectangle rect = new System.Drawing.Rectangle();

            for (q = 0; q < GetListCount(v); q = q + 1)
            {
                try
                {
                    Entity m_obj1 = new Entity(GetListItem(v, q));

                    double textheight;
                    int angle;
                    string str;
                    double[] point;
                    Entity m_obj2;
                    int angle2;

                    textheight = GetEntityHeight(m_obj1);
                    // Rotation is truncated to int before comparing. The first orientation branch
                    // is therefore taken for 0 or less and for 6 or more.
                    angle = (int)GetRotation(m_obj1);
                    point = (double[])GetInsertionPoint(m_obj1);

                    for (int i = 0; i < GetListCount(h); i = i + 1)
                    {
                        m_obj2 = (Entity)GetListItem(h, i);
                        angle2 = (int)GetRotation(m_obj2);

                        // A candidate is considered only when its truncated rotation equals the
                        // primary's.
                        if (angle2 == angle)
                        {
                            if (angle < Math.PI / 4 || angle > 7 * Math.PI / 4)
                            {
                                if (AreStringsEqual(juxing, LookupStrings.ResourceStrings.pADXAEF8bD(9878)) == true)
                                {
                                    // Height is multiplied before the cast, so textheight 2.5 at
                                    // (10,20) gives X 7, Y 20, Width 7, Height 5.
                                    rect.X = (int)(point[0] - textheight * 1);
                                    rect.Y = (int)point[1];
                                    rect.Width = (int)(textheight * 3);
                                    rect.Height = (int)(textheight * 2);
                                }
                                else if (AreStringsEqual(juxing, LookupStrings.ResourceStrings.pADXAEF8bD(9894)) == true)
                                {
                                    rect.X = (int)point[0];
                                    rect.Y = (int)(point[1] - textheight / 2);
                                    rect.Width = (int)(textheight * 2);
                                    rect.Height = (int)textheight;
                                }
                                else if (AreStringsEqual(juxing, LookupStrings.ResourceStrings.pADXAEF8bD(9910)) == true)
                                {
                                    // For example, textheight 2.5 at (10,20) gives X -5, Y 18
                                    // (18.75 truncated), Width 15, Height 2.
                                    rect.X = (int)(point[0] - textheight * 6);
                                    rect.Y = (int)(point[1] - textheight / 2);
                                    rect.Width = (int)(textheight * 6);
                                    rect.Height = (int)textheight;
                                }
                            }
                            else
                            {
                                if (AreStringsEqual(juxing, LookupStrings.ResourceStrings.pADXAEF8bD(9926)) == true)
                                {
                                    rect.X = (int)(point[0] - textheight * 2);
                                    rect.Y = (int)(point[1] - textheight * 1);
                                    rect.Width = (int)(textheight * 2);
                                    rect.Height = (int)(textheight * 3);
                                }
                                else if (AreStringsEqual(juxing, LookupStrings.ResourceStrings.pADXAEF8bD(9942)) == true)
                                {
                                    // Here the box is centred horizontally on the insertion point,
                                    // one text height wide and extending two heights from Y.
                                    rect.X = (int)(point[0] - textheight / 2);
                                    rect.Y = (int)point[1];
                                    rect.Width = (int)textheight;
                                    rect.Height = (int)(textheight * 2);
                                }
                                else if (AreStringsEqual(juxing, LookupStrings.ResourceStrings.pADXAEF8bD(9958)) == true)
                                {
                                    rect.X = (int)(point[0] - textheight / 2);
                                    rect.Y = (int)(point[1] - textheight * 6);
                                    rect.Width = (int)textheight;
                                    rect.Height = (int)(textheight * 6);
                                }
                            }

                            // The candidate's coordinates are truncated to int. Contains includes
                            // the left and top edges but excludes the right and bottom edges.
                            if (rect.Contains((int)((double[])GetInsertionPoint(m_obj2))[0],
                                (int)((double[])GetInsertionPoint(m_obj2))[1]) == true)
                            {
                                // Three placeholders are filled in turn: primary text, candidate
                                // text, then a fixed replacement string.
                                str = (string)ReplaceText2(geshi, LookupStrings.ResourceStrings.pADXAEF8bD(9974), GetTextString(m_obj1));
                                str = (string)ReplaceText2(str, LookupStrings.ResourceStrings.pADXAEF8bD(9980), GetTextString(m_obj2));
                                str = (string)ReplaceText2(str, LookupStrings.ResourceStrings.pADXAEF8bD(9986), LookupStrings.ResourceStrings.pADXAEF8bD(9992));

                                // The selector decides which entity survives: on a match the
                                // primary keeps the text, otherwise the candidate does.
                                if (AreStringsEqual(firstChar, LookupStrings.ResourceStrings.pADXAEF8bD(9998)) == true)
                                {
                                    SetTextString(m_obj1, str);
                                    DeleteEntity(m_obj2);
                                }
                                else
                                {
                                    SetTextString(m_obj2, str);
                                    DeleteEntity(m_obj1);
                                }

                                // Removing the matched candidate stops it pairing with a later
                                // primary. The break limits each primary to one merge.
                                RemoveListItemAt(h, i);
                                break;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // A failing primary is reported and skipped, and the loop continues with the
                    // next one.
                    ShowMessage(GetExceptionMessage(ex));
                }

                // The label shows the maximum and the value from before this item's increment.
                SetControlText2(label1, ConcatArray(new object[]
                {
                    LookupStrings.ResourceStrings.pADXAEF8bD(10004),
                    GetProgressMaximum(progressBar1),
                    LookupStrings.ResourceStrings.pADXAEF8bD(10010),
                    GetProgressValue(progressBar1)
                }));

                SetProgressValue(progressBar1, GetProgressValue(progressBar1) + 1);
            }

            // The final status text replaces the last count once all primaries are processed.
            SetControlText2(label1, LookupStrings.ResourceStrings.pADXAEF8bD(10030));
        }
    }
}
