/*
 * Reads entities from drawing selections and turns them into data or measurements: a coordinate
 * table, height and text lists, pillar label values, and polyline area and length figures. The
 * polyline methods either add a new polyline from a flat point array or take the first picked one.
 * They scale raw area by 1/1,000,000 and length by 1/1,000, rounded to three decimals. Segment
 * labelling writes a text entity per polyline edge. The methods share the currentEntity and
 * polyLineEntity fields, and each call overwrites them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Text.RegularExpressions;
using LookupStrings;
using ToCAD;

namespace Publics
{
	public partial class Acad : Methods
	{
		public DataTable GetCoordinateTable()
		{
			DataTable dataTable = new DataTable();
			AddColumn(GetTableColumns(dataTable), ResourceStrings.pADXAEF8bD(16038), typeof(string));
			AddColumn(GetTableColumns(dataTable), ResourceStrings.pADXAEF8bD(16052), typeof(string));
			SelectionSet selectionSet = (SelectionSet)LookupValue(ResourceStrings.pADXAEF8bD(16066), "");
			int num = GetSelectionCount(selectionSet);
			for (int num3 = 0; num3 < num; num3++)
			{
				Entity entity = (Entity)GetSelectionItem(selectionSet, num3);
				// Only entities whose area lies strictly between 500 and 3000 get a row. For
				// example, 1200 is kept, while 500 and 3000 are skipped.
				if (!(GetArea(entity) < 3000.0) || !(GetArea(entity) > 500.0))
				{
					continue;
				}
				DataRow dataRow = (DataRow)NewTableRow(dataTable);
				// Both columns come from the array that GetCoordinate returns for index 0: its
				// first value goes in column 0 and its second in column 1.
				SetRowValueAt(dataRow, 0, ((double[])GetCoordinate(entity, 0))[0]);
				SetRowValueAt(dataRow, 1, ((double[])GetCoordinate(entity, 0))[1]);
				AddRow(GetTableRows(dataTable), dataRow);
			}
			return dataTable;
		}

		public ArrayList GetHeightTexts()
		{
			ArrayList arrayList = new ArrayList();
			SelectionSet selectionSet = (SelectionSet)LookupValue(ResourceStrings.pADXAEF8bD(16230), "");
			int num = GetSelectionCount(selectionSet);
			// An empty selection returns the empty list without playing the prompt.
			if (num <= 0)
			{
				return arrayList;
			}
			TryPlay(ResourceStrings.pADXAEF8bD(16242));
			List<int> list = new List<int>();
			List<string> list2 = new List<string>();
			for (int num3 = 0; num3 < num; num3++)
			{
				this.currentEntity = (Entity)GetSelectionItem(selectionSet, num3);
				double value2 = RoundValue(GetEntityHeight(this.currentEntity), 2);
				string value = value2.ToString(ResourceStrings.pADXAEF8bD(16254));
				// Only the last two characters of the formatted, two-decimal height are parsed
				// into the integer list.
				list.Add(ParseInt2(GetRightText(value, 2)));
				list2.Add((string)GetTextString(this.currentEntity));
			}
			// The integer list is added before the text list, and both hold one entry per selected
			// entity in selection order.
			AddToList(arrayList, list);
			AddToList(arrayList, list2);
			return arrayList;
		}

		/// <summary>
		/// zhuhao, Bcc and Hcc keep the caller's values unless a text matches, and a later match
		/// overwrites an earlier one.
		/// </summary>
		public void MB_PickPillarData(ref string zhuhao, ref float Bcc, ref float Hcc, int color)
		{
			TryPlay(ResourceStrings.pADXAEF8bD(16266));
			SelectionSet entity = (SelectionSet)LookupValue(ResourceStrings.pADXAEF8bD(16284), "");
			int num3 = GetSelectionCount(entity);
			for (int num = 0; num < num3; num++)
			{
				string s = "";
				this.currentEntity = (Entity)GetSelectionItem(entity, num);
				s = (string)TrimString(GetTextString(this.currentEntity));
				string pattern2 = ResourceStrings.pADXAEF8bD(16296);
				if (RegexIsMatch(s, pattern2))
				{
					Match match = (Match)RegexMatch(s, pattern2);
					zhuhao = (string)GetCaptureValue(match);
					SetEntityColor(this.currentEntity, color);
				}
				string pattern = ResourceStrings.pADXAEF8bD(16322);
				if (RegexIsMatch(s, pattern))
				{
					Match match = (Match)RegexMatch(s, pattern);
					Bcc = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), ResourceStrings.pADXAEF8bD(16388))));
					Hcc = ParseInt2(GetCaptureValue(GetGroupByName(GetMatchGroups(match), ResourceStrings.pADXAEF8bD(16394))));
					SetEntityColor(this.currentEntity, color);
				}
			}
			// The two extra picks run only when Bcc or Hcc is still zero. A nonzero value found
			// earlier is then added to, not replaced.
			if (Bcc != 0f && Hcc != 0f)
			{
				return;
			}
			TryPlay(ResourceStrings.pADXAEF8bD(16400));
			entity = (SelectionSet)LookupValue(ResourceStrings.pADXAEF8bD(16416), "");
			for (int num = 0; num < GetSelectionCount(entity); num++)
			{
				// Each read value is rounded and cast to int before it is summed into Bcc, and the
				// same is done for Hcc below.
				Bcc = Bcc + (int)RoundValue(this.ReadEntityValue((Entity)GetSelectionItem(entity, num)));
			}
			TryPlay(ResourceStrings.pADXAEF8bD(16460));
			entity = (SelectionSet)LookupValue(ResourceStrings.pADXAEF8bD(16476), "");
			for (int num = 0; num < GetSelectionCount(entity); num++)
			{
				Hcc = Hcc + (int)RoundValue(this.ReadEntityValue((Entity)GetSelectionItem(entity, num)));
			}
		}

		public double MB_DrawPolyLine_GetArea(double[] pt, float lineW)
		{
			this.polyLineEntity = (Entity)AddPolyline(pt);
			SetConstantWidth(this.polyLineEntity, lineW);
			// The area is divided by 1,000,000 and rounded to three decimals, so an area of
			// 2,500,000 returns 2.5.
			return RoundValue(GetArea(this.polyLineEntity) / 1000000.0, 3);
		}

		public double[] MB_DrawPolyLine_GetAreaLength(double[] pt, float lineW)
		{
			double[] array = new double[2];
			this.polyLineEntity = (Entity)AddPolyline(pt);
			array[0] = RoundValue(GetArea(this.polyLineEntity) / 1000000.0, 3);
			array[1] = RoundValue(GetLength2(this.polyLineEntity) / 1000.0, 3);
			SetConstantWidth(this.polyLineEntity, lineW);
			return array;
		}

		public string[] MB_GetPolyLine_GetAreaLength(float bl, float lineW, int color, float bzzg)
		{
			string[] array = new string[2];
			TryPlay(ResourceStrings.pADXAEF8bD(16520));
			SelectionSet selectionSet = (SelectionSet)LookupValue(ResourceStrings.pADXAEF8bD(16534), "");
			if (GetSelectionCount(selectionSet) <= 0)
			{
				// With nothing picked, both result strings stay null.
				return array;
			}
			this.polyLineEntity = (Entity)GetSelectionItem(selectionSet, 0);
			// The scale bl is squared because area grows with the square of a linear scale. For
			// example, an area of 4,000,000 with bl 2 gives 4 × 2 × 2 = 16.
			array[0] = (string)ToStringValue2(RoundValue(GetArea(this.polyLineEntity) / 1000000.0 * bl * bl, 3));
			SetConstantWidth(this.polyLineEntity, lineW);
			SetEntityColor(GetSelectionItem(selectionSet, 0), color);
			List<double> list = this.CreateSegmentLengthTexts(this.polyLineEntity, bl, bzzg);
			string text = "";
			for (int num2 = 0; num2 < GetDoubleListCount(list); num2++)
			{
				text = (string)ConcatThree2(text, ResourceStrings.pADXAEF8bD(16558), list[num2]);
			}
			// Each length is appended after the separator, so the text's first character is
			// dropped to remove the start of the leading separator.
			array[1] = (string)SubstringFrom(text, 1);
			return array;
		}

		private List<double> CreateSegmentLengthTexts(Entity entity, float bl, float fontHeight)
		{
			List<double> list = new List<double>();
			double[] array = new double[3];
			double[] vertices = null;
			double[] coordinates;
			// A closed polyline gets its first vertex appended to the flat x,y array, which also
			// produces the closing edge. A closed rectangle's 8 values become 10, giving 4
			// segments, while an open 4-vertex line gives 3.
			if (entity.Closed)
			{
				coordinates = entity.Coordinates;
				vertices = new double[coordinates.Length + 2];
				coordinates.CopyTo(vertices, 0);
				vertices[coordinates.Length] = coordinates[0];
				vertices[coordinates.Length + 1] = coordinates[1];
			}
			else
			{
				vertices = entity.Coordinates;
			}
			for (int num = 0; num < vertices.Length - 3; num += 2)
			{
				double dx = Math.Abs(vertices[num + 2] - vertices[num]);
				double dy = Math.Abs(vertices[num + 3] - vertices[num + 1]);
				// The edge length is divided by 1000 and multiplied by bl, so dx 3000, dy 4000 and
				// bl 1 give 5.
				double segmentLength = Math.Round(Math.Sqrt(dx * dx + dy * dy) / 1000.0 * bl, 3);
				list.Add(segmentLength);
				string text = segmentLength.ToString();
				double[] startPoint = new double[3];
				startPoint[0] = vertices[num];
				startPoint[1] = vertices[num + 1];
				double[] endPoint = new double[3];
				endPoint[0] = vertices[num + 2];
				endPoint[1] = vertices[num + 3];
				double value = ToCAD.Utility.AngleFromXAxis(startPoint, endPoint);
				int length = text.Length;
				array[0] = (startPoint[0] + endPoint[0]) / 2.0;
				array[1] = (startPoint[1] + endPoint[1]) / 2.0;
				// Edges whose angle is between 2.9 and 3.4 radians, near π, get the label offset
				// to the opposite side. They are also rotated by the angle minus π.
				if (value > 2.9 && value < 3.4)
				{
					array = this.OffsetPointByAngle(array, value, -fontHeight * 1.2, length * fontHeight * 0.3);
				}
				else
				{
					array = this.OffsetPointByAngle(array, value, fontHeight * 0.25, length * fontHeight * 0.3);
				}
				this.currentEntity = Document.AddText(text, array, (double)fontHeight);
				if (value > 2.9 && value < 3.4)
				{
					value -= Math.PI;
				}
				this.currentEntity.Rotate(array, value);
			}
			return list;
		}
	}
}
