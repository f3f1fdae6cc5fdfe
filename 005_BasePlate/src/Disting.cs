/*
 * Finds pairs of parallel, overlapping 2D segments between 10 and 600 units apart and returns a
 * four-corner rectangle centred between each pair. Add stores each segment as a
 * direction-normalized Line. Insight repeatedly pulls out one group of parallel lines, sorted by
 * offset, and passes it to Find. Find builds Beam rectangles in a BeamList, which merges collinear
 * beams. Insight empties the stored lines, so segments must be added again before another run.
 */
using Snow;
using Grand;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.CompilerServices;

namespace BasePlate {
	public class Disting {
		private class DisObj {
			public Point2d Start;
			public Vector2d N;
			public double Length;
			/// <summary>
			/// N is a unit vector flipped into one half-plane by the Line constructor, so a dot
			/// product above 0.99999 means the two lines share a direction.
			/// </summary>
			public bool Parallel(DisObj lk) {
				return N * lk.N > 0.99999;
			}
			/// <summary>
			/// Projects lk onto this axis. Example: Length 10, lk at d0 5 with length 3 gives d1 8,
			/// so true; ends that only touch give false.
			/// </summary>
			public bool IsUnion(DisObj lk) {
				double d0 = N * (lk.Start - Start);
				double d1 = d0 + lk.Length;
				return d0 < Length && d1 > 0;
			}
			public double Distance(Point2d pt) {
				return N.Rotate90() * (pt - Start);
			}
		}
		private class Line : DisObj {
			public double Dist;
			public Line(Point2d sp, Point2d ep) {
				N = ep - sp;
				Length = N.Length();
				Start = sp;
				// Reverses segments pointing toward negative X, or negative Y when vertical, so
				// either drawing direction yields the same N.
				if(N.X < 0 || N.X == 0 && N.Y < 0) {
					Start = ep;
					N = N.R();
				}
				N /= Length;
				// Dist is the line's signed offset from the origin, the key TakeOut sorts by.
				Dist = N.Rotate90() * new Vector2d(Start.X, Start.Y);
			}
		}
		private class Beam : DisObj {
			public double Width;
			public Beam(Line a, Line b) {
				N = a.N;
				// Centerline lies halfway between a and b; Start moves back by d2 when b begins
				// earlier. Example: a length 100, b starting 20 before a with length 50 gives
				// Length max(100, 30) + 20 = 120.
				double wid = a.Distance(b.Start) * 0.5;
				double d1 = N * (b.Start - a.Start);
				double d2 = Math.Min(d1, 0);
				Length = Math.Max(a.Length, d1 + b.Length) - d2;
				Start = a.Start + a.N.Rotate90() * wid + N * d2;
				Width = Math.Abs(wid);
			}
			/// <summary>
			/// Absorbs b when its start is within 1 unit of this centerline and the spans touch or
			/// overlap; Width is kept.
			/// </summary>
			public bool Union(Beam b) {
				double d = Math.Abs(Distance(b.Start));
				if(d > 1) {
					return false;
				}
				double d0 = N * (b.Start - Start);
				double d1 = d0 + b.Length;
				if(d0 <= Length && d1 >= 0) {
					double d2 = Math.Min(d0, 0);
					double d3 = Math.Max(Length, d1);
					Start = Start + N * d2;
					Length = d3 - d2;
					return true;
				}
				return false;
			}
			public Point2d[] GatData() {
				Vector2d n90 = N.Rotate90();
				Point2d[] pts = new Point2d[4];
				pts[0] = Start + n90 * Width;
				pts[1] = Start - n90 * Width;
				pts[2] = pts[1] + N * Length;
				pts[3] = pts[0] + N * Length;

				return pts;
			}
		}
		private class BeamList {
			List<Beam> mBeams;
			/// <summary>
			/// Merged beams are nulled, not removed, so the indices stay valid.
			/// </summary>
			public void Add(Beam b) {
				for(int i = 0; i < mBeams.Count; i++) {
					if(mBeams[i] != null && b.Union(mBeams[i])) {
						mBeams[i] = null;
					}
				}
				mBeams.Add(b);
			}
			/// <summary>
			/// Smallest gap from obj's start to the outer edge of an overlapping beam; gaps below
			/// -1 are skipped, gaps under 1 become 0, and -1 means none.
			/// </summary>
			public double FindBeam(DisObj obj) {
				double d = double.MaxValue;
				for(int i = 0; i < mBeams.Count; i++) {
					if(mBeams[i] != null && mBeams[i].IsUnion(obj)) {
						double d2 = mBeams[i].Distance(obj.Start);
						d2 -= mBeams[i].Width;
						if(d2 >= -1 && d2 < d) {
							d = d2;
						}
					}
				}
				// d starts above float.MaxValue, so this passes only when a beam matched.
				if(d < float.MaxValue) {
					if(d < 1) {
						d = 0;
					}
					return d;
				}
				return -1;
			}
			public void GetData(List<Point2d[]> pts) {
				for(int i = 0; i < mBeams.Count; i++) {
					if(mBeams[i] != null) {
						pts.Add(mBeams[i].GatData());
					}
				}
			}
			public BeamList() {
				mBeams = new List<Beam>();
			}
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		internal static void __Select(Editor e) {
			PromptEntitySResult re = e.SelectEntityS("批量", u => u is ISegment2D);
			if(!re.IsOK) {
				return;
			}
			Disting ds = new Disting();
			for(int i = 0; i < re.Value.Length; i++) {
				var line = (ISegment2D)re.Value[i];
				ds.Add(line.Start, line.End);
			}
			List<Point2d[]> pts = new List<Point2d[]>();
			ds.Insight(pts);
			for(int i = 0; i < pts.Count; i++) {
				var pl = new AcPolyline2D(pts[i], 2, true);
				pl.Color = Color.Red;
				e.AddEntity(pl, true);
			}
		}

		List<Line> mLines;
		[MethodImpl(MethodImplOptions.NoInlining)]
		public Disting() {
			mLines = new List<Line>();
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void Insight(List<Point2d[]> pts) {
			while(mLines.Count > 0) {
				var lines = TakeOut();
				Find(lines, pts);
			}
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		public void Add(Point2d sp, Point2d ep) {
			Line line = new Line(sp, ep);
			mLines.Add(line);
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private List<Line> TakeOut() {
			if(mLines.Count == 0) {
				return null;
			}
			List<Line> lines = new List<Line>(); ;
			List<Line> line1 = new List<Line>();
			var line = mLines[0];
			line1.Add(line);
			for(int i = 1; i < mLines.Count; i++) {
				if(line.Parallel(mLines[i])) {
					line1.Add(mLines[i]);
				} else {
					lines.Add(mLines[i]);
				}
			}
			mLines = lines;
			line1.Sort((a, b)=>a.Dist.CompareTo(b.Dist));
			return line1;
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private void Find(List<Line> lines, List<Point2d[]> pts) {
			BeamList blist = new BeamList();
			for(int i = 0; i < lines.Count; i++) {
				Line line0 = lines[i];
				List<Line> temp = new List<Line>();
				for(int j = i + 1; j < lines.Count; j++) {
					// Lines are sorted by Dist, so temp lists partners more than 10 units away in
					// increasing offset.
					if(line0.IsUnion(lines[j]) && lines[j].Dist - line0.Dist > 10) {
						temp.Add(lines[j]);
					}
				}
				if(temp.Count > 0) {
					double d = blist.FindBeam(line0);
					// line0 already lies on a beam edge, so it gets no new beam.
					if(d >= 0 && d <= 1) {
						continue;
					}
					double d1 = temp[0].Dist - line0.Dist;
					if(d1 < 600) {
						// Every partner within 1 unit of the nearest offset gets its own beam.
						if(d < 0 || d > 10) {
							double d2 = temp[0].Dist;
							for(int j = 0; j < temp.Count; j++) {
								if(Math.Abs(temp[j].Dist - d2) > 1) {
									break;
								}
								blist.Add(new Beam(line0, temp[j]));
							}
						}
					}
				}
			}
			blist.GetData(pts);
		}
	}
}
