/*
 * Scans a CAD selection for entities of four resource-named kinds and sorts each kept point into a
 * lower or upper group by comparing one coordinate with a threshold. It returns one value per
 * group and can also record bounds and advance a state held by the caller. A separate routine
 * draws a polyline and tags it with six strings. ComputeSegmentIndices reads the shared
 * currentEntity field for its offsets, and DrawPolyLine stores its new entity in the shared
 * polyLineEntity field. The state passed by reference links calls: a call with state 10 picks the
 * next state from what it found, and later calls use that state to fill in missing values.
 */
using System.Windows.Forms;

namespace Publics
{
    public partial class Acad : Methods
    {
        /// <summary>
        /// Returns {lower, upper}. Only matching entities whose third point coordinate exceeds 90
        /// count, and when several fall on the same side, the last one read sets that side's value
        /// and bounds. Each counted entity is then either deleted or moved to a layer that depends
        /// on side and recoloured. An exception on one item skips only that item.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private int[] ComputeSegmentIndices(ToCAD.SelectionSet selection, ref double[] bounds, int side, double threshold, ref int state, int defaultSize, string sizeText, int color, bool deleteItems)
        {
            int[] result = new int[2];
            int lowerValue = 0;
            int upperValue = 0;

            if (state != 22)
            {
                for (int i = 0; i < GetSelectionCount(selection); i++)
                {
                    try
                    {
                        object item = GetSelectionItem(selection, i);
                        object name = GetObjectName(item);
                        if (!AreStringsEqual(name, LookupStrings.ResourceStrings.GetString(12312))
                            && !AreStringsEqual(name, LookupStrings.ResourceStrings.GetString(12332))
                            && !AreStringsEqual(name, LookupStrings.ResourceStrings.GetString(12354))
                            && !AreStringsEqual(name, LookupStrings.ResourceStrings.GetString(12398)))
                        {
                            continue;
                        }

                        double[] point = ReadPointFromEntity((ToCAD.Entity)item);
                        if (!(point[2] > 90d))
                        {
                            continue;
                        }

                        if (point[side] < threshold)
                        {
                            lowerValue = RoundToMultiple(point[2], 5);
                            if (state == 10)
                            {
                                // With side 0 the x stays put and y is pushed out, and with side 1
                                // the reverse. For a height of 100 and point (1000, 2000), side 0
                                // gives (1000, 2250) and side 1 gives (750, 2000).
                                bounds[0] = point[0] - (GetEntityHeight(currentEntity) + 150d) * side;
                                bounds[1] = point[1] + (GetEntityHeight(currentEntity) + 150d) * (1 - side);
                            }
                        }
                        else
                        {
                            upperValue = RoundToMultiple(point[2], 5);
                            if (state == 10)
                            {
                                bounds[2] = point[0] - (GetEntityHeight(currentEntity) + 150d) * side;
                                bounds[3] = point[1] + (GetEntityHeight(currentEntity) + 150d) * (1 - side);
                            }
                        }

                        if (deleteItems)
                        {
                            DeleteEntity(item);
                        }
                        else
                        {
                            if (side == 0)
                            {
                                SetEntityLayer(item, LookupStrings.ResourceStrings.GetString(12442));
                            }
                            else
                            {
                                SetEntityLayer(item, LookupStrings.ResourceStrings.GetString(12460));
                            }

                            SetEntityColor(item, color);
                        }
                    }
                    catch
                    {
                    }
                }
            }

            // Fills in missing values according to state, and a non-empty sizeText replaces
            // defaultSize here. In state 11 with both values still zero, half the parsed size is
            // used for both sides.
            if (state == 11)
            {
                if (lowerValue == 0 && upperValue == 0)
                {
                    if (IsNotEqualText(sizeText, ""))
                    {
                        defaultSize = ParseInt2(sizeText) / 2;
                    }

                    lowerValue = defaultSize;
                    upperValue = lowerValue;
                }
                else if (lowerValue == 0 || upperValue == 0)
                {
                    // One side is missing, so the found value is used for both sides and halved if
                    // it exceeds the larger bounds span minus 400. Spans of 500 and 800 give a
                    // limit of 400, so 600 becomes 300 while 300 stays.
                    lowerValue = MaxInt(lowerValue, upperValue);
                    double spanX = AbsoluteValue(bounds[2] - bounds[0]);
                    double spanY = AbsoluteValue(bounds[3] - bounds[1]);
                    double limit = (spanX > spanY ? spanX : spanY) - 400d;
                    if (lowerValue > limit)
                    {
                        lowerValue /= 2;
                    }

                    upperValue = lowerValue;
                }
            }
            else if (state == 12 && lowerValue == 0)
            {
                if (IsNotEqualText(sizeText, ""))
                {
                    defaultSize = ParseInt2(sizeText);
                }

                lowerValue = defaultSize;
            }
            else if (state == 21 && upperValue == 0)
            {
                if (IsNotEqualText(sizeText, ""))
                {
                    defaultSize = ParseInt2(sizeText);
                }

                upperValue = defaultSize;
            }
            else if (state == 10)
            {
                // State 10 only classifies: both found gives 11, none gives 22 (which skips the
                // scan on later calls), only lower gives 12, and only upper gives 21.
                if (lowerValue > 0 && upperValue > 0)
                {
                    state = 11;
                }
                else if (lowerValue == 0 && upperValue == 0)
                {
                    state = 22;
                }
                else if (lowerValue != 0)
                {
                    state = 12;
                }
                else
                {
                    state = 21;
                }
            }

            result[0] = lowerValue;
            result[1] = upperValue;
            return result;
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public void DrawPolyLine(double[] pl, int zdkj, string layerName, double width, string[] arr)
        {
            // A set resource flag makes the call do nothing, leaving polyLineEntity unchanged.
            if (LookupStrings.ResourceStrings.GetFlag(232))
            {
                return;
            }

            // An empty layerName keeps the current active layer.
            bool hud = IsNotEqualText(layerName, "");
            if (hud)
            {
                SetActiveLayer(layerName);
            }

            polyLineEntity = (ToCAD.Entity)AddPolyline(pl);
            SetConstantWidth(polyLineEntity, width);

            // Attaches arr[0] to arr[5] as extended data under a resource-named application, each
            // paired with group code 1000, the DXF code for a string, so arr needs at least six
            // elements.
            SetXData2(polyLineEntity, LookupStrings.ResourceStrings.GetString(12478), new object[]
            {
                1000, arr[0],
                1000, arr[1],
                1000, arr[2],
                1000, arr[3],
                1000, arr[4],
                1000, arr[5]
            });
        }
    }
}
