/*
 * Walks a GeneralShape one verb at a time and copies each verb's points out, keeping a running
 * point offset that MoveNext advances by the point count of the verb it leaves. A non-fixed shape
 * is snapshotted on construction so later edits do not disturb the walk; a fixed one is shared,
 * since it can no longer change.
 */
using System;
using System.Drawing.Drawing2D;
using Forming;

namespace Shapes
{
    partial class GeneralShape
    {
        internal class PathEnumerator
        {
            int index;

            readonly Pointf[] points;

            readonly int pointTotal;

            readonly PathVerb[] verbs;

            readonly int verbTotal;

            int pointOffset;

            #region Properties .........................................

            internal PathVerb Current ()
            {
                return this.verbs [index];
            }

            internal int VerbTotal ()
            {
                return this.verbTotal;
            }

            internal int PointTotal ()
            {
                return this.pointTotal;
            }
            #endregion

            #region Constructor ........................................

            internal PathEnumerator (GeneralShape shape)
            {
                index    = -1;
                this.pointTotal = shape.pointCount;
                this.verbTotal    = shape.verbCount;

                if (shape.isFixed)
                {
                    points   = shape.pathPoints;
                    verbs = shape.pathVerbs;
                    return;
                }
                points = new Pointf[this.pointTotal];
                Array.Copy (shape.pathPoints, points, this.pointTotal);
                verbs = new PathVerb[
                        this.verbTotal];
                Array.Copy (shape.pathVerbs, verbs, this.verbTotal);
            }

            #endregion


            #region Object Interaction Methods .........................

            internal bool MoveNext ()
            {
                // Stops once index reaches the last verb; with zero verbs, -1 > -2 and nothing is
                // returned. Example: verbs M Q give index 0 with offset 0, then index 1 with
                // offset 1, then false.
                if (index > this.verbTotal - 2)
                    return false;
                // Nothing precedes the first verb, so its offset stays 0.
                if (index >= 0)
                    this.pointOffset += 
                        GeneralShape.PointCounts [(byte) 
                        verbs [this.index]];
                ++index;
                return true;
            }

            /// <summary>
            /// Copies the current verb's points into target at a; valid only after MoveNext
            /// returned true, since index -1 would throw.
            /// </summary>
            internal PathVerb CopyPoints (
                Pointf[] target, int a)
            {
                var type = this.verbs [this.index];
                int count = GeneralShape.PointCounts [
                    (byte) type];
                int iter2 = this.pointOffset;

                Array.Copy (points, iter2, target, a, count);
                return type;
            }
            #endregion
        }
    }
}
