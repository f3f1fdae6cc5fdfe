/*
 * Reads the user's current drawing selection and turns its entities into tabular data.
 * PickTableData splits the selection by object name into texts, kept with their insertion points,
 * and lines, whose start coordinates become column and row boundaries. It merges boundaries closer
 * than the first text's height and drops each text into the cell that encloses it.
 * shiqulianliangshuju keeps only texts matching a pattern, sorts them through DataView sort
 * strings, snaps close values together and joins the values into one string. Both methods leave
 * the shared currentEntity field on the last text they read, and PickTableData also leaves
 * PolylineEntity on the last line it read.
 */
using System.Collections.Generic;
using System.Data;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using ToCAD;

namespace Publics
{
  public partial class Acad : Methods
  {
    /// <summary>
    /// Builds a grid with one column fewer than the column boundaries and one row fewer than the
    /// row boundaries. It returns an empty table when nothing is selected.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public DataTable PickTableData()
    {
      DataTable table = new DataTable();
      SelectionSet selection = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.GetString(10042), "");
      int count = GetSelectionCount(selection);
      if (count <= 0)
        return table;
      TryPlay(LookupStrings.ResourceStrings.GetString(10064));
      // Taken from the first matched text only. If no text matches it stays 0, and the merge loops
      // below then remove nothing, because sorted gaps are never below zero.
      double height = 0.0;
      List<string[]> texts = new List<string[]>();
      for (int i = 0; i < count; i++)
      {
        if (!AreStringsEqual(GetObjectName(GetSelectionItem(selection, i)), LookupStrings.ResourceStrings.GetString(10076)))
          continue;
        currentEntity = (Entity)GetSelectionItem(selection, i);
        string text = ComposeFileName((string)GetTextString(currentEntity), GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
        text = (string)ReplaceText2(text, LookupStrings.ResourceStrings.GetString(10096), LookupStrings.ResourceStrings.GetString(10106));
        text = (string)ReplaceText2(text, LookupStrings.ResourceStrings.GetString(10112), LookupStrings.ResourceStrings.GetString(10122));
        double[] point = (double[])GetInsertionPoint(currentEntity);
        // Coordinates are stored as formatted strings and parsed back when texts are placed, so
        // they pass through that format on the way.
        string[] item = new string[3];
        item[0] = text;
        item[1] = point[0].ToString(LookupStrings.ResourceStrings.GetString(10128));
        item[2] = point[1].ToString(LookupStrings.ResourceStrings.GetString(10134));
        texts.Add(item);
        if (height == 0.0)
          height = GetEntityHeight(currentEntity);
      }

      List<int> columnLines = new List<int>();
      List<int> rowLines = new List<int>();
      for (int i = 0; i < count; i++)
      {
        if (!AreStringsEqual(GetObjectName(GetSelectionItem(selection, i)), LookupStrings.ResourceStrings.GetString(10140)))
          continue;
        PolylineEntity = (Entity)GetSelectionItem(selection, i);
        double[] start = (double[])GetStartPoint(PolylineEntity);
        double[] end = (double[])GetEndPoint(PolylineEntity);
        // A line that spans more in y than in x is treated as a column boundary at its start x.
        // Any other line is a row boundary at its start y. Both values are truncated to int.
        if (AbsoluteValue(start[0] - end[0]) < AbsoluteValue(start[1] - end[1]))
          columnLines.Add((int)start[0]);
        else
          rowLines.Add((int)start[1]);
      }

      SortIntList(columnLines);
      // Walks backward and removes the lower of two boundaries closer than the text height.
      // Example with height 2.5: [0, 2, 100] first compares 100-2, which is kept, then 2-0, which
      // removes 0 and leaves [2, 100].
      for (int i = GetIntListCount(columnLines) - 2; i >= 0; i--)
      {
        if (columnLines[i + 1] - columnLines[i] < height)
          RemoveIntAt(columnLines, i);
      }
      SortIntList(rowLines);
      for (int i = GetIntListCount(rowLines) - 2; i >= 0; i--)
      {
        if (rowLines[i + 1] - rowLines[i] < height)
          RemoveIntAt(rowLines, i);
      }
      // Reversed so the row boundaries descend. Row r then lies between rowLines[r] above and
      // rowLines[r+1] below.
      ReverseIntList(rowLines);

      for (int i = 0; i < GetIntListCount(columnLines) - 1; i++)
        AddColumnNamed(GetTableColumns(table), ConcatObjects2(LookupStrings.ResourceStrings.GetString(10160), i));
      for (int i = 0; i < GetIntListCount(rowLines) - 1; i++)
      {
        DataRow newRow = (DataRow)NewTableRow(table);
        AddRow(GetTableRows(table), newRow);
      }

      for (int i = 0; i < GetRecordCount(texts); i++)
      {
        string text = texts[i][0];
        double x = ParseDouble(texts[i][1]);
        double y = ParseDouble(texts[i][2]);
        // Tries the lowest band first. With bounds [300, 200, 100, 0] and y = 150, r = 2 fails
        // because 150 is not below 100, and r = 1 succeeds because 150 is below 200, giving row 1.
        // The column is the first c where x is below columnLines[c], giving cell column c-1.
        for (int r = GetIntListCount(rowLines) - 2; r >= 0; r--)
        {
          if (!(y < rowLines[r]))
            continue;
          for (int c = 1; c < GetIntListCount(columnLines); c++)
          {
            if (!(x < columnLines[c]))
              continue;
            object cellRow = GetRowAt(GetTableRows(table), r);
            // A cell whose text is one character or shorter is overwritten. A longer one has the
            // new text appended after a separator.
            if (GetStringLength(GetRowValueAt(cellRow, c - 1).ToString()) <= 1)
              SetRowValueAt(cellRow, c - 1, text);
            else
              SetRowValueAt(cellRow, c - 1, ConcatThree2(GetRowValueAt(cellRow, c - 1), LookupStrings.ResourceStrings.GetString(10178), text));
            break;
          }
          // Leaves after the first band that fits, even if no column matched. A text whose x lies
          // past the last column boundary lands in no cell.
          break;
        }
      }
      return table;
    }

    /// <summary>
    /// Returns an empty string when nothing is selected or no text matches the pattern.
    /// </summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public string shiqulianliangshuju()
    {
      string result = "";
      SelectionSet selection = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.GetString(10184), "");
      int count = GetSelectionCount(selection);
      if (count <= 0)
        return result;
      TryPlay(LookupStrings.ResourceStrings.GetString(10196));
      double height = 0.0;
      DataTable points = new DataTable();
      AddColumn(GetTableColumns(points), LookupStrings.ResourceStrings.GetString(10208), typeof(string));
      AddColumn(GetTableColumns(points), LookupStrings.ResourceStrings.GetString(10218), typeof(double));
      AddColumn(GetTableColumns(points), LookupStrings.ResourceStrings.GetString(10232), typeof(double));
      for (int i = 0; i < count; i++)
      {
        if (!AreStringsEqual(GetObjectName(GetSelectionItem(selection, i)), LookupStrings.ResourceStrings.GetString(10246)))
          continue;
        currentEntity = (Entity)GetSelectionItem(selection, i);
        string text = ComposeFileName((string)GetTextString(currentEntity), GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
        // Non-matching texts are skipped before height is read, so height comes from the first
        // matching text.
        if (!RegexIsMatch(text, LookupStrings.ResourceStrings.GetString(10266)))
          continue;
        if (height == 0.0)
          height = GetEntityHeight(currentEntity);
        DataRow row = (DataRow)NewTableRow(points);
        SetRowValue(row, LookupStrings.ResourceStrings.GetString(10318), text);
        double[] point = (double[])GetInsertionPoint(currentEntity);
        SetRowValue(row, LookupStrings.ResourceStrings.GetString(10328), RoundValue(point[0]));
        SetRowValue(row, LookupStrings.ResourceStrings.GetString(10342), RoundValue(point[1]));
        AddRow(GetTableRows(points), row);
      }

      SetViewSort(GetDefaultView(points), LookupStrings.ResourceStrings.GetString(10356));
      DataTable sorted = (DataTable)ToTable2(GetDefaultView(points));
      // Walks backward and sets a row's value to the next row's value when the gap is below
      // height. Comparisons use the already-updated next value. Example with height 1.5 and values
      // 10, 11, 12: row 1 becomes 12, then 12-10 = 2 leaves row 0 at 10.
      for (int i = GetCollectionCount(GetTableRows(sorted)) - 2; i >= 0; i--)
      {
        double current = (double)GetRowValue(GetRowAt(GetTableRows(sorted), i), LookupStrings.ResourceStrings.GetString(10378));
        double next = (double)GetRowValue(GetRowAt(GetTableRows(sorted), i + 1), LookupStrings.ResourceStrings.GetString(10392));
        if (next - current < height)
          SetRowValue(GetRowAt(GetTableRows(sorted), i), LookupStrings.ResourceStrings.GetString(10406), next);
      }

      SetViewSort(GetDefaultView(sorted), LookupStrings.ResourceStrings.GetString(10420));
      DataTable lines = (DataTable)ToTable2(GetDefaultView(sorted));
      if (GetCollectionCount(GetTableRows(lines)) <= 0)
        return result;
      // Starts from the last row of the re-sorted table, then prepends nothing and appends the
      // earlier rows' values in reverse order.
      result = GetRowValue(GetRowAt(GetTableRows(lines), GetCollectionCount(GetTableRows(lines)) - 1), LookupStrings.ResourceStrings.GetString(10464)).ToString();
      for (int i = GetCollectionCount(GetTableRows(lines)) - 2; i >= 0; i--)
      {
        double current = (double)GetRowValue(GetRowAt(GetTableRows(lines), i), LookupStrings.ResourceStrings.GetString(10474));
        double next = (double)GetRowValue(GetRowAt(GetTableRows(lines), i + 1), LookupStrings.ResourceStrings.GetString(10488));
        // The separator depends on spacing. Gaps larger than height get one separator and all
        // others get the other.
        if (next - current > height)
          result = (string)ConcatStrings(result, LookupStrings.ResourceStrings.GetString(10502), GetRowValue(GetRowAt(GetTableRows(lines), i), LookupStrings.ResourceStrings.GetString(10510)).ToString());
        else
          result = (string)ConcatStrings(result, LookupStrings.ResourceStrings.GetString(10520), GetRowValue(GetRowAt(GetTableRows(lines), i), LookupStrings.ResourceStrings.GetString(10528)).ToString());
      }
      return result;
    }
  }
}
