/*
 * Draws an EditableText with its selection highlighted, using a renderer that shares the canvas,
 * transform and cached pens of an existing GraphicsRenderer. SetEdit stores the text, and DrawText
 * compares it with the target's original content. On a match, DrawText draws the target's content
 * and highlight once, then clears originalText so that later calls fall through to plain text
 * drawing.
 */
using System.Drawing.Drawing2D;
using Forming;
using TextEditing;

namespace Rendering.Editing
{
	class EditingRenderer : GraphicsRenderer
	{
		internal EditableText target;
		internal string originalText;
		internal string editedText;

		internal EditingRenderer(EditableText a, GraphicsRenderer m) : base(m)
		{
			originalText = "";
			editedText = "";

			target = a;
			originalText = a.OriginalContent;
		}

		public override void SetEdit(string strEdit)
		{
			editedText = strEdit;
		}

		public override void DrawText(string txt_, Pointf lb, float height, float angle = 0f, int align = 0, float xscale = 1f)
		{
			if (originalText != "" && originalText == editedText)
			{
				if (target.Lines == null)
					return;

				base.DrawText(target.GetContent(), lb, height, angle, align, xscale);

				const float Std_ConnectScale = 1.2f;
				float slant = 0.2f * height;
				float tw = height * target.Lines.Length + slant * (target.Lines.Length - 1);
				float x = 0;
				// Same vertical layout as GraphicsRenderer.DrawText, e.g. 2 lines at height 10:
				// slant 2, tw 22, so y is 12 by default, 1 with flag 4 and -10 with flag 8; then
				// lowered a tenth of height.
				float y = (align & 4) > 0 ? tw / 2 - height : (align & 8) > 0 ? -height : tw - height;
				y -= height * 0.1f;

				int min = target.CaretIndex;
				int max = target.CaretIndex + target.SelectionLength;
				// Normalizes a negative SelectionLength, e.g. caret 5, length -3 gives min 2, max
				// 5.
				if (min > max)
				{
					min = max;
					max = target.CaretIndex;
				}

				for (int i = 0; i < target.Lines.Length; i++)
				{
					x = (align & 1) > 0 ? -target.Lines[i].TotalAdvance() / 2 : (align & 2) > 0 ? -target.Lines[i].TotalAdvance() : 0;
					target.Lines[i].DrawHighlight(this, x, y, target.Transform, min, max, Std_ConnectScale * height);
					y -= height + slant;
				}

				// Makes the highlight one-shot for this renderer.
				originalText = "";
				return;
			}

			base.DrawText(txt_, lb, height, angle, align, xscale);
		}
	}
}
