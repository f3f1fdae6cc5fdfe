/*
 * Matches the composed Text_5 pattern at the start of the input and splits the match into a
 * BeamJinFormat: an optional leading letter, upper-cased, into Bracket; the bar list in Data; and
 * group 8 in Separator. Extract returns null when nothing matches and, when del is set, removes
 * the first match from in_str.
 */
using System;
using System.Text.RegularExpressions;

namespace Earth.Beam
{
	public struct BeamJinFormat
	{
		public char Bracket;
		public string Data;
		public string Separator;
	}

	public class BeamJin
	{
		private static string Text_1 = @"(B|Z)?\s*\d+(\s*(C|:|-|_)\s*\d+(\.\d+)?)";
		private static string Text_2 = @"((" + Text_1 + @")+(/\d+)?)(\s*[,，]?\s*)";
		private static string Text_3 = @"(" + Text_2 + @")+";
		private static string Text_4 = @"((" + Text_3 + @")+(;|；)?)";
		private static string Text_5 = @"^[\s|//(|\.]*" + @"(B|Z|J|b|z|j)?\s*(" + Text_4 + @")";

		public static BeamJinFormat? Extract(ref string in_str, bool del) {
			BeamJinFormat t = new BeamJinFormat();
			if (System.Text.RegularExpressions.Regex.IsMatch(in_str, Text_5)) {
				Match mt = System.Text.RegularExpressions.Regex.Match(in_str, Text_5);
				if (del) {
					in_str = (new System.Text.RegularExpressions.Regex(Text_5)).Replace(in_str, @"", 1);
				}

				// Bracket stays '\0' when no letter precedes the data.
				if (mt.Groups[1].Value!="") {
					t.Bracket = char.ToUpper(mt.Groups[1].Value[0]);
				}
				t.Data = mt.Groups[2].Value;
				// Group 8 is the B or Z before the last matched bar item.
				t.Separator = mt.Groups[8].Value;
			}else{
				return null;
			}
			return t;
		}
	}
}
