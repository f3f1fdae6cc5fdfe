/*
 * Reads text entities from CAD selection sets and processes them in two ways. PickNumber splits
 * the selected texts by substring into labels and candidate texts. It pairs each label with the
 * first candidate lying in one of several boxes around the label's insertion point, appends that
 * candidate, and returns the labels sorted. IsPointInBox provides the inclusive rectangle test
 * used for that pairing. heduizhujingenshu repeatedly asks for a selection and reports when a
 * number totalled from the selected texts differs from a count of mid-sized shapes; both public
 * methods assign the currentEntity member as they go.
 */
using System;
using System.Linq;
using ToCAD;
using System.Data;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
namespace Publics
{
    public partial class Acad : Publics.Methods
    {
        [MethodImpl(MethodImplOptions.NoInlining)]
        public DataTable PickNumber()
        {
            // Table holds texts matching the first substring with position, height and a parsed
            // value; Reply holds candidate texts to attach, with no parsed value.
            DataTable Table = new DataTable();
            DataTable Reply = new DataTable();
            int i, j;
            string razmer;
            SelectionSet SS;
            DataRow dr;
            double[] Coord;
            int h;
            double E1, N1;
            int razmer_number;
            double Ctwo_x, Ctwo_y;
            int other;
            Table.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(15480), typeof(string));
            Table.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(15496), typeof(double));
            Table.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(15510), typeof(double));
            Table.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(15524), typeof(int));
            Table.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(15532), typeof(int));
            Reply.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(15542), typeof(string));
            Reply.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(15558), typeof(double));
            Reply.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(15572), typeof(double));
            Reply.Columns.Add(LookupStrings.ResourceStrings.pADXAEF8bD(15586), typeof(int));
            TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(15594));
            SS = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(15606), "");
            // If the selection set is empty, the loop is skipped and an empty, already-shaped
            // table is returned.
            int NN = SS.Count;
            for (int tr = 0; tr < NN; tr++)
            {
                currentEntity = SS[tr];
                razmer = currentEntity.TextString.Trim();
                // A text containing both substrings goes only to Table, because the first test
                // wins; texts with neither are ignored.
                if (razmer.Contains(LookupStrings.ResourceStrings.pADXAEF8bD(15618)))
                {
                    // Only the X and Y of the insertion point are stored.
                    Coord = (double[])GetInsertionPoint(currentEntity);
                    dr = Table.NewRow();
                    dr[LookupStrings.ResourceStrings.pADXAEF8bD(15624)] = razmer;
                    dr[LookupStrings.ResourceStrings.pADXAEF8bD(15640)] = Coord[0];
                    dr[LookupStrings.ResourceStrings.pADXAEF8bD(15654)] = Coord[1];
                    dr[LookupStrings.ResourceStrings.pADXAEF8bD(15668)] = GetEntityHeight(currentEntity);
                    dr[LookupStrings.ResourceStrings.pADXAEF8bD(15676)] = ParseVal(razmer);
                    Table.Rows.Add(dr);
                }
                else if (razmer.Contains(LookupStrings.ResourceStrings.pADXAEF8bD(15686)))
                {
                    Coord = (double[])GetInsertionPoint(currentEntity);
                    dr = Reply.NewRow();
                    dr[LookupStrings.ResourceStrings.pADXAEF8bD(15692)] = razmer;
                    dr[LookupStrings.ResourceStrings.pADXAEF8bD(15708)] = Coord[0];
                    dr[LookupStrings.ResourceStrings.pADXAEF8bD(15722)] = Coord[1];
                    dr[LookupStrings.ResourceStrings.pADXAEF8bD(15736)] = GetEntityHeight(currentEntity);
                    Reply.Rows.Add(dr);
                }
            }
            for (i = 0; i < Table.Rows.Count; i++)
            {
                E1 = (double)Table.Rows[i][LookupStrings.ResourceStrings.pADXAEF8bD(15744)];
                N1 = (double)Table.Rows[i][LookupStrings.ResourceStrings.pADXAEF8bD(15758)];
                razmer_number = (int)Table.Rows[i][LookupStrings.ResourceStrings.pADXAEF8bD(15772)];
                // other stays -1 until a Reply row is matched; h starts as razmer_number and is
                // overwritten by each Reply row's height as the scan proceeds.
                other = -1;
                h = razmer_number;
                for (j = 0; j < Reply.Rows.Count; j++)
                {
                    Ctwo_x = (double)Reply.Rows[j][LookupStrings.ResourceStrings.pADXAEF8bD(15780)];
                    Ctwo_y = (double)Reply.Rows[j][LookupStrings.ResourceStrings.pADXAEF8bD(15794)];
                    h = (int)Reply.Rows[j][LookupStrings.ResourceStrings.pADXAEF8bD(15808)];
                    // First pass: the box has its lower-left corner at (E1 - h, N1 - 3h) and is 3h
                    // wide and 3h tall. For example, E1=100, N1=50 and h=2 give x from 98 to 104
                    // and y from 44 to 50, edges included.
                    if (IsPointInBox(E1 - h, N1 - h * 3, h * 3, h * 3, Ctwo_x, Ctwo_y))
                    {
                        other = j;
                        break;
                    }
                }
                if (other == -1)
                {
                    // The second pass runs only when the first found nothing. Here h keeps the
                    // height of the last Reply row scanned, or razmer_number if Reply is empty.
                    // Per row, three boxes are tried in order: one rising from N1, one to the
                    // right from E1 + 2h, and one to the left ending at E1.
                    for (j = 0; j < Reply.Rows.Count; j++)
                    {
                        Ctwo_x = (double)Reply.Rows[j][LookupStrings.ResourceStrings.pADXAEF8bD(15816)];
                        Ctwo_y = (double)Reply.Rows[j][LookupStrings.ResourceStrings.pADXAEF8bD(15830)];
                        if (IsPointInBox(E1 - h, N1, h * 3, razmer_number * 2, Ctwo_x, Ctwo_y) ||
                            IsPointInBox(E1 + h * 2, N1 - h, h * 3, h * 2, Ctwo_x, Ctwo_y) ||
                            IsPointInBox(E1 - razmer_number * 3, N1 - h, razmer_number * 3, h * 2, Ctwo_x, Ctwo_y))
                        {
                            other = j;
                            break;
                        }
                    }
                }
                if (other > -1)
                {
                    Table.Rows[i][LookupStrings.ResourceStrings.pADXAEF8bD(15844)] = ConcatObjects2(
                        Table.Rows[i][LookupStrings.ResourceStrings.pADXAEF8bD(15860)],
                        Reply.Rows[other][LookupStrings.ResourceStrings.pADXAEF8bD(15876)]);
                    // Removing the matched row means each Reply text attaches to at most one Table
                    // row, and earlier Table rows get first pick. other is used before the removal
                    // shifts the indices.
                    Reply.Rows.RemoveAt(other);
                }
            }
            // The sort only affects the view; ToTable returns a new table in that order, and Table
            // itself keeps its insertion order.
            Table.DefaultView.Sort = LookupStrings.ResourceStrings.pADXAEF8bD(15892);
            return Table.DefaultView.ToTable();
        }
        
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool IsPointInBox(double x, double y, int width, int height,double curX, double curY)

        {
            // The point is inside when x <= curX <= x + width and y <= curY <= y + height; a
            // negative width or height makes the test false for every point.
            bool mok;
            mok = false;
            if (curX >= x)
                if (curY >= y)
                    if (curY <= y + height)
                        if (curX <= x + width)
                            mok = true;
            return mok;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void heduizhujingenshu()
        {
            int i, j;
  
            int picking = 0;

            SelectionSet SS;
            
            string rablati="";
            int picks;
            string rat;
            Entity shape;
            // At most 100 selection rounds are run; an empty selection returns at once.
            for (i = 0; i < 100; i++)
            {
                SS = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(15910), "");
                if (SS.Count == 0)
                {
                    return;
                }
                rablati = "";
                picking = 0;
                for (j = 0; j < SS.Count; j++)
                {
                    // Entities are sorted into two kinds by object name; any other kind is
                    // skipped.
                    if (AreStringsEqual(GetObjectName(SS[j]), LookupStrings.ResourceStrings.pADXAEF8bD(15944)))
                    {
                        currentEntity = SS[j];
                        rat = currentEntity.TextString.Trim();
                        // The converted text of every matching entity is appended to one string
                        // per round, so the later sum covers all selected texts together.
                        rablati += ComposeFileName(rat, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
                    }
                    else if (AreStringsEqual(GetObjectName(SS[j]), LookupStrings.ResourceStrings.pADXAEF8bD(15964)))
                    {
                        shape = SS[j];
                        // Only shapes whose area lies strictly between 500 and 3000 are counted;
                        // both bounds are excluded.
                        if (GetArea(shape) < 3000d && GetArea(shape) > 500d)
                        {
                            picking = picking + 1;
                        }
                    }
                }
                // Any exception from summing or reporting is swallowed, and the loop moves on to
                // the next selection.
                try
                {
                    picks = SumNumbersInText(rablati);
                    // When the shape count and the summed number differ, a five-part message built
                    // from both figures is passed to GetIntegerValue; when they match, nothing is
                    // output.
                    if (picking != picks)
                    {
                        object[] plus = new object[5];
                        plus[0] = LookupStrings.ResourceStrings.pADXAEF8bD(15992);
                        plus[1] = picks;
                        plus[2] = LookupStrings.ResourceStrings.pADXAEF8bD(16002);
                        plus[3] = picking;
                        plus[4] = LookupStrings.ResourceStrings.pADXAEF8bD(16020);
                        GetIntegerValue(ConcatArray(plus));
                    }
                }
                catch
                {
                }
            }
        }
    }
}
