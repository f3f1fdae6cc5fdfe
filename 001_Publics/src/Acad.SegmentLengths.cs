/*
 * Writes each segment's length, rounded with RoundToMultiple to 5, as a text label of height d at
 * the segment's midpoint. The label is shifted with OffsetPointByAngle by amounts scaled from d
 * and the label's character count, then rotated to the segment's angle.
 */
using System.Windows.Forms;
using System.Speech.Synthesis;

using ToCAD;

namespace Publics
{
	public partial class Acad : Methods
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		private void LabelSegmentLengths(Entity e, float d)
		{
			double[] ee, centreRisId, pointDepart, pointFin, point;
			double normeU, normeV, longueur, angle;
			string sLongueur;
			int nLongueur;
			bool cond;

			centreRisId = new double[3];
			ee = null;
			cond = !IsClosed(e);
			if (cond)
			{
				ee = (double[])GetCoordinates(e);
			}
			else
			{
				// Une polyligne fermée reçoit son premier point à la fin
				pointDepart = (double[])GetCoordinates(e);
				// The two extra slots repeat the first x,y pair so the loop also labels the
				// closing segment.
				ee = new double[pointDepart.Length + 2];
				CopyArrayTo(pointDepart, ee, 0);
				ee[pointDepart.Length] = pointDepart[0];
				ee[pointDepart.Length + 1] = pointDepart[1];
			}

			// Coordinates are flat x,y pairs, and stopping before Length-3 keeps ee[i+3] in range:
			// for example, 6 values (3 vertices) give i=0 and i=2, which is two segments.
			for (int i = 0; i < ee.Length - 3; i += 2)
			{
				normeU = AbsoluteValue(ee[i + 2] - ee[i]);
				normeV = AbsoluteValue(ee[i + 3] - ee[i + 1]);
				longueur = SquareRoot(normeU * normeU + normeV * normeV);
				sLongueur = (string)ToStringValue2(RoundToMultiple(longueur, 5));

				point = new double[3];
				point[0] = ee[i];
				point[1] = ee[i + 1];
				pointDepart = point;
				point = new double[3];
				point[0] = ee[i + 2];
				point[1] = ee[i + 3];
				pointFin = point;

				angle = AngleBetweenVectors(pointDepart, pointFin);
				nLongueur = GetStringLength(sLongueur);
				centreRisId[0] = (pointDepart[0] + pointFin[0]) / 2;
				centreRisId[1] = (pointDepart[1] + pointFin[1]) / 2;
				centreRisId = OffsetPointByAngle(centreRisId, angle, d * 0.25, nLongueur * d * 0.3);
				// currentEntity is left holding the last label that was added.
				currentEntity = (Entity)AddText(sLongueur, centreRisId, d);
				RotateEntity(currentEntity, centreRisId, angle);
			}
		}
	}
}
