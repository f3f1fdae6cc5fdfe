/*
 * Reads a CAD selection, works out which axis its reference entities run along, collects their
 * cross-axis positions, and classifies a marker segment against those positions.
 * GetFloorTopTteelData drives the flow. ClassifyEntityOrientation picks the coordinate index, and
 * GetBoundingBox2 builds the segment and deletes its source entity. ParseFloorLabels derives a
 * label from the selection's text entities, and ComputeSegmentIndices receives all of these
 * results. Entities are held one at a time in shared instance fields while they are read. The
 * result is an untyped ArrayList, so callers depend on its element order.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using ToCAD;

namespace Publics
{
	public partial class Acad : Methods
	{
		/// <summary>
		/// Returns an empty list when nothing is selected or no entity of the position type exists.
		/// A slanted orientation gives the single element 2. Otherwise the list holds orientation,
		/// sorted positions, segment box, segment type, label and indices, in that order.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public ArrayList GetFloorTopTteelData(int wzmcd, int color, bool sfsc, string wzmpj, Hashtable has_zdybh, string lbx)
		{
			ArrayList arrayList = new ArrayList();
			// Runs a looked-up command before reading the selection that lbx identifies.
			TryPlay(LookupStrings.ResourceStrings.pADXAEF8bD(11776));
			SelectionSet selectionSet = (SelectionSet)LookupValue(LookupStrings.ResourceStrings.pADXAEF8bD(11794), lbx);
			int count = GetSelectionCount(selectionSet);
			if (count <= 0)
			{
				return arrayList;
			}
			// 0 means x is constant along the reference entity and 1 means y; 2 stops processing
			// because neither axis can be used.
			int orientation = ClassifyEntityOrientation(selectionSet);
			if (orientation == 2)
			{
				AddToList(arrayList, orientation);
				return arrayList;
			}
			List<double> list = new List<double>();
			for (int i = 0; i < count; i++)
			{
				if (!AreStringsEqual(GetObjectName(GetSelectionItem(selectionSet, i)), LookupStrings.ResourceStrings.pADXAEF8bD(11870)))
				{
					continue;
				}
				PolylineEntity = (Entity)GetSelectionItem(selectionSet, i);
				// The start-point component at the orientation index is each entity's cross
				// position, for example x for vertical ones.
				list.Add(((double[])GetStartPoint(PolylineEntity))[orientation]);
			}
			if (GetDoubleListCount(list) == 0)
			{
				return arrayList;
			}
			// Sorting makes list[0] the minimum and the last item the maximum, which the tolerance
			// window and ComputeSegmentIndices rely on.
			SortDoubleList(list);
			double[] array = GetBoundingBox2(selectionSet);
			int offset = 150;
			int segmentType = 0;
			// A zero start x and zero top in the box mean GetBoundingBox2 found no entity, which
			// is type 10.
			if (array[0] != 0.0 || array[3] != 0.0)
			{
				// Worked example: positions 1000 and 4000 give a window of 850 to 4150. A segment
				// from 900 to 4100 is 22, 900 to 5000 is 21, 500 to 4100 is 12 and 500 to 5000 is
				// 11. A start exactly equal to lower also ends up as 11.
				double lower = list[0] - offset;
				double upper = list[GetDoubleListCount(list) - 1] + offset;
				double start = array[orientation];
				double end = array[2 + orientation];
				if (start > lower && end < upper)
				{
					segmentType = 22;
				}
				else if (start > lower && end > upper)
				{
					segmentType = 21;
				}
				else if (start < lower && end < upper)
				{
					segmentType = 12;
				}
				else
				{
					segmentType = 11;
				}
			}
			else
			{
				segmentType = 10;
			}
			AddToList(arrayList, orientation);
			AddToList(arrayList, list);
			AddToList(arrayList, array);
			string[] labels = ParseFloorLabels(selectionSet, color, wzmpj, has_zdybh);
			// segmentType is appended only after this call, which takes it by ref, so any value
			// written back is what callers receive.
			int[] indices = ComputeSegmentIndices(selectionSet, ref array, orientation, list[0], ref segmentType, wzmcd, labels[1], color, sfsc);
			AddToList(arrayList, segmentType);
			AddToList(arrayList, labels[0]);
			AddToList(arrayList, indices);
			return arrayList;
		}

		/// <summary>
		/// Only the first entity of the looked-up type decides, and with none the result is 1.
		/// Worked: start (0,0) and end (3,2000) give dx 3 &lt; dy 2000 with dx ≤ 5, so 0; end
		/// (2000,10) gives dy 10 &gt; 5, so 2.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private int ClassifyEntityOrientation(SelectionSet selectionSet)
		{
			int result = 1;
			for (int i = 0; i < GetSelectionCount(selectionSet); i++)
			{
				if (!AreStringsEqual(GetObjectName(GetSelectionItem(selectionSet, i)), LookupStrings.ResourceStrings.pADXAEF8bD(11890)))
				{
					continue;
				}
				PolylineEntity = (Entity)GetSelectionItem(selectionSet, i);
				double dx = AbsoluteValue(((double[])GetStartPoint(PolylineEntity))[0] - ((double[])GetEndPoint(PolylineEntity))[0]);
				double dy = AbsoluteValue(((double[])GetStartPoint(PolylineEntity))[1] - ((double[])GetEndPoint(PolylineEntity))[1]);
				if (dx < dy)
				{
					result = (dx > 5.0) ? 2 : 0;
				}
				else if (dy > 5.0)
				{
					result = 2;
				}
				return result;
			}
			return result;
		}

		/// <summary>
		/// Turns a bounding box into a segment: its left edge when the box is at least as tall as
		/// wide, else its top edge. The first entity with fewer than 13 coordinate values is
		/// deleted and its segment returned. If every entity has 13 or more, the last one's segment
		/// is kept without deletion, and with no entity the result is all zeros.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private double[] GetBoundingBox2(SelectionSet selectionSet)
		{
			double[] result = new double[4];
			for (int i = 0; i < GetSelectionCount(selectionSet); i++)
			{
				if (!AreStringsEqual(GetObjectName(GetSelectionItem(selectionSet, i)), LookupStrings.ResourceStrings.pADXAEF8bD(11910)))
				{
					continue;
				}
				polyLineEntity = (Entity)GetSelectionItem(selectionSet, i);
				double[] box = (double[])GetBoundingBox3(polyLineEntity);
				double[] lowerLeft = new double[2] { box[0], box[1] };
				double[] upperRight = new double[2] { box[2], box[3] };
				double width = upperRight[0] - lowerLeft[0];
				double height = upperRight[1] - lowerLeft[1];
				if (!(width > height))
				{
					result[0] = lowerLeft[0];
					result[1] = lowerLeft[1];
					result[2] = lowerLeft[0];
					result[3] = upperRight[1];
				}
				else
				{
					result[0] = lowerLeft[0];
					result[1] = upperRight[1];
					result[2] = upperRight[0];
					result[3] = upperRight[1];
				}
				if (((Array)GetCoordinates(polyLineEntity)).Length >= 13)
				{
					continue;
				}
				DeleteEntity(GetSelectionItem(selectionSet, i));
				return result;
			}
			return result;
		}

		/// <summary>
		/// Returns the label in slot 0 and an optional second token in slot 1, both empty when no
		/// text qualifies. Only the first qualifying text entity is used, and an exception on any
		/// entity is swallowed so the loop moves on.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private string[] ParseFloorLabels(SelectionSet selectionSet, int color, string defaultText, Hashtable customNumbers)
		{
			string[] array = new string[2];
			array[0] = "";
			array[1] = "";
			for (int i = 0; i < GetSelectionCount(selectionSet); i++)
			{
				try
				{
					bool isOtherType = !AreStringsEqual(GetObjectName(GetSelectionItem(selectionSet, i)), LookupStrings.ResourceStrings.pADXAEF8bD(11938)) && !AreStringsEqual(GetObjectName(GetSelectionItem(selectionSet, i)), LookupStrings.ResourceStrings.pADXAEF8bD(11958));
					if (isOtherType)
					{
						continue;
					}
					currentEntity = (Entity)GetSelectionItem(selectionSet, i);
					string word = (string)TrimString(GetTextString(currentEntity));
					// Text qualifies if it contains either looked-up marker or its leading integer
					// from ParseLeadingInt is below 400.
					bool skip = !StringContains(word, LookupStrings.ResourceStrings.pADXAEF8bD(11980)) && !StringContains(word, LookupStrings.ResourceStrings.pADXAEF8bD(11986)) && !(ParseLeadingInt(word) < 400);
					if (skip)
					{
						continue;
					}
					array[0] = ComposeFileName(word, GlobalSetup.LevelOneMark, GlobalSetup.LevelTwoMark, GlobalSetup.LevelThreeMark, GlobalSetup.LevelFourMark);
					string pattern = LookupStrings.ResourceStrings.pADXAEF8bD(11992);
					// A matching label is rebuilt from three named groups around a fixed
					// separator, and its entity is put on one of two layers by rotation before
					// being deleted.
					if (RegexIsMatch(array[0], pattern))
					{
						Match match = (Match)RegexMatch(array[0], pattern);
						array[0] = (string)ConcatFour(GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12156))), GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12162))), LookupStrings.ResourceStrings.pADXAEF8bD(12168), GetCaptureValue(GetGroupByName(GetMatchGroups(match), LookupStrings.ResourceStrings.pADXAEF8bD(12174))));
						if (GetRotation(currentEntity) < 1.0)
						{
							SetEntityLayer(GetSelectionItem(selectionSet, i), LookupStrings.ResourceStrings.pADXAEF8bD(12180));
						}
						else
						{
							SetEntityLayer(GetSelectionItem(selectionSet, i), LookupStrings.ResourceStrings.pADXAEF8bD(12198));
						}
						DeleteEntity(GetSelectionItem(selectionSet, i));
					}
					else if (array[0].Length > 0 && array[0].Length < 6)
					{
						// Composed labels of 1 to 5 characters are resolved through customNumbers
						// keyed by the raw text; a value like "A B" gives label A and second token
						// B.
						try
						{
							string target = GetHashtableValue(customNumbers, word).ToString();
							char[] separator = new char[1] { ' ' };
							string[] parts = (string[])SplitString(target, separator);
							array[0] = parts[0];
							if (!(parts.Length <= 1))
							{
								array[1] = parts[1];
							}
							DeleteEntity(GetSelectionItem(selectionSet, i));
						}
						catch
						{
							// Any failure in the lookup falls back to prompting the user, with
							// defaultText as the default.
							array[0] = PromptInputString((string)ConcatStrings2(LookupStrings.ResourceStrings.pADXAEF8bD(12216), defaultText), defaultText);
						}
					}
					else
					{
						// Empty labels and labels of six or more characters get a fixed looked-up
						// value.
						array[0] = LookupStrings.ResourceStrings.pADXAEF8bD(12264);
					}
					return array;
				}
				catch
				{
				}
			}
			return array;
		}
	}
}
