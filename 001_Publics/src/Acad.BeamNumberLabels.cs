/*
 * Numbers table rows and labels them as text in the drawing. Rows are grouped by column 0, and
 * each row learns its group size. The first row of each group gets the next sequential number. For
 * every row, two rotated texts are added at its position: the number and the group size. Three
 * sorted copies of the input carry the work, and columns 6 and 7 are rewritten in them as scratch
 * values.
 */
using System;  
using Microsoft.VisualBasic;  
using System.Data;  
using System.Management;  
using System.Runtime.CompilerServices;  
using ToCAD;  
using static Microsoft.VisualBasic.Interaction;  
using static Microsoft.VisualBasic.Strings;  
using static Microsoft.VisualBasic.Conversion;  
using System.Data.Common;  
namespace Publics
{  
    public partial class Acad : Methods 
    {  
        /// <summary>
        /// Returns the next unused number so a caller can continue numbering from it. Columns 1 to
        /// 3 must hold doubles and columns 6 and 7 ints, because they are unboxed by cast.
        /// </summary>
        private int ExportTableEntities(DataTable AcadData, string nameTable, int baseNumber, int styleMArk, double erorTable)
        {
            string sDumpKey, nameOpora;
            DataTable dt, dtE, dtb;
            string groupKey;
            int groupCount, i, lastNumber;
            double[] aRadius;
            double radiusExtKruga, radiusIntKruga, angRotExtKruga, angRotIntKruga;
            int heightSign;

            AddLayer(LookupStrings.ResourceStrings.pADXAEF8bD(8254), 4);
            sDumpKey = LookupStrings.ResourceStrings.pADXAEF8bD(8270);
            nameOpora = LookupStrings.ResourceStrings.pADXAEF8bD(8292);
            // When nameTable matches, a second layer is added and both sort column names are
            // replaced.
            if (nameTable == LookupStrings.ResourceStrings.pADXAEF8bD(8314))
            {
                AddLayer(LookupStrings.ResourceStrings.pADXAEF8bD(8322), 1);
                sDumpKey = LookupStrings.ResourceStrings.pADXAEF8bD(8338);
                nameOpora = LookupStrings.ResourceStrings.pADXAEF8bD(8360);
            }

            AcadData.DefaultView.Sort = LookupStrings.ResourceStrings.pADXAEF8bD(8382) + sDumpKey + LookupStrings.ResourceStrings.pADXAEF8bD(8404) + nameOpora;
            dt = AcadData.DefaultView.ToTable();

            // Expects at least one row. In this forward pass, the first row of each run of equal
            // column-0 values gets the marker 10000 in column 6 and count 1. Later rows take the
            // running count and zero the row before, so only the run's last row keeps the total; a
            // run of three ends as 0, 0, 3.
            groupKey = dt.Rows[0][0].ToString();
            dt.Rows[0][6] = 10000;
            dt.Rows[0][7] = 1;
            groupCount = 1;
            for (i = 1; i < dt.Rows.Count; i++)
            {
                if (groupKey == dt.Rows[i][0].ToString())
                {
                    groupCount++;
                    dt.Rows[i][7] = groupCount;
                    dt.Rows[i - 1][7] = 0;
                }
                else
                {
                    groupKey = dt.Rows[i][0].ToString();
                    dt.Rows[i][6] = 10000;
                    dt.Rows[i][7] = 1;
                    groupCount = 1;
                }
            }

            // The backward pass copies each run's total onto its zeroed rows, turning 0, 0, 3 into
            // 3, 3, 3.
            for (i = dt.Rows.Count - 1; i >= 0; i--)
            {
                if ((int)dt.Rows[i][7] <= 0)
                    dt.Rows[i][7] = groupCount;
                else
                    groupCount = (int)dt.Rows[i][7];
            }

            dt.DefaultView.Sort = sDumpKey + LookupStrings.ResourceStrings.pADXAEF8bD(8410) + nameOpora;
            dtE = dt.DefaultView.ToTable();

            // Only marked run starts are numbered, in this sort order, from baseNumber upward.
            for (i = 0; i < dtE.Rows.Count; i++)
            {
                if ((int)dtE.Rows[i][6] == 10000)
                {
                    dtE.Rows[i][6] = baseNumber;
                    baseNumber++;
                }
            }
            lastNumber = baseNumber;

            dtE.DefaultView.Sort = LookupStrings.ResourceStrings.pADXAEF8bD(8416) + sDumpKey + LookupStrings.ResourceStrings.pADXAEF8bD(8438) + nameOpora;
            dtb = dtE.DefaultView.ToTable();

            aRadius = new double[3];
            for (i = 0; i < dtb.Rows.Count; i++)
            {
                // Rows with no positive number reuse the last number seen in this order.
                if ((int)dtb.Rows[i][6] <= 0)
                    dtb.Rows[i][6] = baseNumber;
                else
                    baseNumber = (int)dtb.Rows[i][6];

                radiusExtKruga = (double)dtb.Rows[i][1];
                radiusIntKruga = (double)dtb.Rows[i][2];
                angRotExtKruga = (double)dtb.Rows[i][3];
                angRotIntKruga = angRotExtKruga;
                // Angles between π/2 and 3π/2 are flipped by π before the quarter turn, which
                // keeps the offset on one side of the text. Angle 0 and angle π both give an
                // offset direction of π/2.
                if (angRotExtKruga - 0.01 > 1.5707963267948966 && angRotExtKruga <= 4.71238898038469)
                    angRotIntKruga -= Math.PI;
                angRotIntKruga += 1.5707963267948966;

                aRadius[0] = radiusExtKruga + Math.Cos(angRotIntKruga) * erorTable;
                aRadius[1] = radiusIntKruga + Math.Sin(angRotIntKruga) * erorTable;
                currentEntity = (Entity)AddText(baseNumber + LookupStrings.ResourceStrings.pADXAEF8bD(8444), aRadius, styleMArk);
                SetRotation(currentEntity, angRotExtKruga);

                // The second label is pushed along the text direction by the number's digit count
                // plus one, times styleMArk/1.7 truncated. Number 12 with styleMArk 5 gives 3 × 2
                // = 6.
                heightSign = (baseNumber.ToString().Length + 1) * (int)(styleMArk / 1.7);
                aRadius[0] += Math.Cos(angRotExtKruga) * heightSign;
                aRadius[1] += Math.Sin(angRotExtKruga) * heightSign;
                currentEntity = (Entity)AddText(LookupStrings.ResourceStrings.pADXAEF8bD(8450) + dtb.Rows[i][7].ToString() + LookupStrings.ResourceStrings.pADXAEF8bD(8456), aRadius, styleMArk);
                SetRotation(currentEntity, angRotExtKruga);
                SetEntityColor(currentEntity, 6);
            }

            // lastNumber was taken before the last pass, so reused numbers do not advance it.
            return lastNumber;
        }
    }
}
