/*
 * Edits a text figure in place. It keeps its own copy of the content, a caret and a signed
 * selection length, and turns WM_CHAR messages, shortcut codes and mouse points into edits. After
 * each content change it rebuilds the glyph lines and bounds. Draw renders the figure through an
 * EditingRenderer inside a frame. Commit records an undo snapshot before handing old and new
 * content to the figure.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Forming;
using Cad.TextRendering;
using Rendering;
using Rendering.Editing;
using Cad.TextRendering.Lines;

namespace TextEditing {
	class EditableText {
		private const int WM_CHAR = 258;
		internal Figure Figure;
		internal fText TextData;
		internal string Content;
		internal string OriginalContent;
		/// <summary>
		/// This can be negative after ExtendSelectionTo, meaning the range runs back from
		/// CaretIndex; NormalizeSelection flips it, e.g. caret 5 and length -3 become caret 2 and
		/// length 3.
		/// </summary>
		internal int SelectionLength;
		internal int CaretIndex;
		internal bool AcceptsReturn;
		internal Boundf Bounds;
		internal MatrixF Transform;
		internal GlyphLine[] Lines = null;

		public EditableText(Figure fig, fText txt, string original) {
			Content = "";
			OriginalContent = "";
			AcceptsReturn = true;
			// Carriage returns are removed so that line breaks are plain '\n', the same as the
			// Return key inserts.
			txt.Text = txt.Text.Replace("\r", "");
			TextData = txt;
			Content = txt.Text;
			Figure = fig;
			OriginalContent = original;
			// Bit value 2 of flags stays set while editing; Commit clears it by masking with 253.
			Figure.flags |= 2;
			CaretIndex = 0;
			SelectionLength = Content.Length;
			RebuildLayout();
			// Maps layout coordinates to drawing coordinates; TryPlaceCaret and ExtendSelectionTo
			// undo the translation, x scale and rotation by hand to go the other way.
			Transform = new MatrixF(1f, 0, 0, 1f, 0, 0);
			Transform *= MatrixF.Rotation(-TextData.Angle);
			Transform *= MatrixF.Scale(TextData.Xscale, 1f);
			Transform *= MatrixF.Translation(TextData.Point.X, TextData.Point.Y);
		}

		/// <summary>
		/// A consumed character zeroes a.Msg and returns true: Return inserts a newline when
		/// AcceptsReturn is set, code 8 deletes like backspace, and printable characters are
		/// inserted.
		/// </summary>
		public bool ProcessCharMessage(ref Message a, System.Windows.Forms.Keys key) {
			if(a.Msg == WM_CHAR) {
				char ch = (char)(int)a.WParam;
				if(ch == '\r' && AcceptsReturn) {
					InsertText("\n");
					a.Msg = 0;
					return true;
				} else if(ch == 8) {
					a.Msg = 0;
					DeleteSelection();
					return true;
				} else if(char.IsNumber(ch) || char.IsLetter(ch) || char.IsSymbol(ch) || char.IsPunctuation(ch) || ch == ' ') {
					String temp = char.ConvertFromUtf32((int)ch).ToString();
					InsertText(temp);
					a.Msg = 0;
					return true;
				}
			}
			return false;
		}

		private void InsertText(string a) {
			NormalizeSelection();
			if(String.IsNullOrEmpty(GetContent())) {
				SetContent(a);
				SelectionLength = 0;
				CaretIndex = a.Length;
			} else {
				// A selection is deleted first, leaving the caret at its start, so typed text
				// replaces the selected range.
				if(SelectionLength != 0)
					DeleteSelection();
				SetContent(GetContent().Insert(CaretIndex, a));
				CaretIndex += a.Length;
			}
		}
		private void DeleteSelection() {
			NormalizeSelection();
			if(CaretIndex < 0 || (CaretIndex) > GetContent().Length)
				return;
			// With no selection this acts as backspace: "abc" with caret 2 becomes "ac" with caret
			// 1.
			if(SelectionLength == 0) {
				if(CaretIndex > 0) {
					CaretIndex--;
					SetContent(GetContent().Remove(CaretIndex, 1));
				}
			} else {
				// A selection running past the end is clamped to the content length.
				if((CaretIndex + SelectionLength) > GetContent().Length)
					SelectionLength = (GetContent().Length - CaretIndex);
				SetContent(GetContent().Remove(CaretIndex, SelectionLength));
				SelectionLength = 0;
			}
		}
		private void NormalizeSelection() {
			if(SelectionLength < 0) {
				CaretIndex += SelectionLength;
				SelectionLength = -SelectionLength;
			}
		}

		internal string GetContent() {
			return Content;
		}

		internal void SetContent(string a) {
			Content = a;
			RebuildLayout();
		}

		public void SelectAll() {
			CaretIndex = 0;
			SelectionLength = Content.Length;
		}


		public bool TryPlaceCaret(Pointf pt) {
			pt.X = pt.X - TextData.Point.X;
			pt.Y = pt.Y - TextData.Point.Y;
			MatrixF m = MatrixF.Scale(1/TextData.Xscale, 1f);
			m *= MatrixF.Rotation(TextData.Angle);
			Pointf P = m * pt;
			// A point outside the bounds, grown by a tenth of the text height, is rejected and
			// leaves the caret unchanged.
			if(!Bounds.Expand(0,TextData.Height * 0.1f).Contains(P)) {
				return false;
			}
			CaretIndex = GetInsertionPosition(P);
			SelectionLength = 0;
			return true;
		}

		public void ExtendSelectionTo(Pointf pt) {
			pt.X = pt.X - TextData.Point.X;
			pt.Y = pt.Y - TextData.Point.Y;
			MatrixF m = MatrixF.Scale(1 / TextData.Xscale, 1f);
			m *= MatrixF.Rotation(TextData.Angle);
			Pointf P = m * pt;
			if(!Bounds.Expand(0, TextData.Height * 0.1f).Contains(P)) {
				return;
			}
			int oldSelLen = GetInsertionPosition(P);
			// The selection runs from CaretIndex to the hit position and is negative when the
			// point lies before the caret.
			SelectionLength = oldSelLen-CaretIndex;
		}

		private void RebuildLayout() {
			if(Content != "") {
				Lines = TextFontLoader.Instance.BuildLines(Content, TextData.Height);
				if(Lines != null && Lines.Length != 0) {
					// Each line counts as Height, plus a 0.2·Height gap between lines: Height 10
					// with three lines gives 30 + 4 = 34.
					float space = 0.2f * TextData.Height;
					float h, w;
					h = TextData.Height * Lines.Length + space * (Lines.Length - 1);
					w = Lines.Max(val => val.TotalAdvance());
					float left, top;
					// Alignment bit 4 centres the block vertically and bit 8 places it wholly at
					// negative y; bits 1 and 2 likewise centre or right-align it horizontally.
					if((TextData.Alignment & 4) > 0)
						top = -h / 2f;
					else if((TextData.Alignment & 8) > 0)
						top = -h;
					else
						top = 0;
					if((TextData.Alignment & 1) > 0)
						left = -(float)w / 2f;
					else if((TextData.Alignment & 2) > 0)
						left = -(float)w;
					else
						left = 0;
					// The bounds gain a gap of 0.2·Height on each side.
					Bounds = new Boundf(new Pointf(left - space, top), new Pointf(left + w + space, top + h));
				} else {
					Lines = null;
					// Without glyph lines, the bounds become a placeholder half a text height
					// wide, and the null Lines makes Draw show a red marker.
					Bounds = new Boundf(Pointf.Zero, new Pointf(TextData.Height / 2f, TextData.Height));
				}
			} else {
				Lines = null;
				Bounds = new Boundf(Pointf.Zero, new Pointf(TextData.Height / 2f, TextData.Height));
			}
		}

		public void Draw(GraphicsRenderer ig) {
			float space = TextData.Height * 0.1f;
			float left = Bounds.Left
				, bottom = Bounds.Bottom - space
				, right = Bounds.Right
				, top = Bounds.Top + space;
			System.Drawing.PointF[] pts = new System.Drawing.PointF[] {
				(System.Drawing.PointF)(Transform * new Pointf(left, bottom)),
				(System.Drawing.PointF)(Transform * new Pointf(left, top)),
				(System.Drawing.PointF)(Transform * new Pointf(right, top)),
				(System.Drawing.PointF)(Transform * new Pointf(right, bottom))
			};
			System.Drawing.Pen pen = new System.Drawing.Pen(System.Drawing.Color.FromArgb(102, 102, 102), 2f / ig.Scale);
			if(Lines == null) {//if no text.
				Pointf p1, p2;
				p1 = Transform * new Pointf(Bounds.Left + Bounds.Width / 2f, Bounds.Top + space);
				p2 = Transform * new Pointf(Bounds.Left + Bounds.Width / 2f, Bounds.Bottom - space);
				ig.SetColor(System.Drawing.Color.Red);
				ig.DrawLine(p1, p2);
			}
			EditingRenderer oI = new EditingRenderer(this, ig);
			oI.SetColor(Figure.Color);
			Figure.InvokeDraw(oI);
			ig.Canvas.DrawPolygon(pen, pts);
			pen.Dispose();
		}

		public bool Commit(Forming.Forming f, bool modify) {
			Figure.flags &= 253;
			if(modify && TextData.Text != Content) {
				// The snapshot is taken before the figure receives the new content so that Undo
				// can restore it. It is popped again if the figure rejects the input.
				f.History.RecordFigures(f.View.Transform, Figure);
				bool ret = Figure.InvokeReceiveInput(OriginalContent, Content);
				if(!ret)
					f.History.DiscardUndo();
				return ret;
			}
			return false;
		}

		private int GetInsertionPosition(Pointf P) {
			if(Lines == null)
				return 0;
			// Line i is chosen for the first i where P.Y exceeds Bounds.Top minus
			// (i+1)·1.1·Height; if no line matches, the result is 0.
			float h = TextData.Height*1.1f;
			float top;
			float left = 0;
			top = Bounds.Top - h;
			for(int i = 0; i < Lines.Length; i++) {
				if(P.Y > top) {
					if((TextData.Alignment & 1) > 0)
						left = -Lines[i].TotalAdvance() / 2f;
					else if((TextData.Alignment & 2) > 0)
						left = -Lines[i].TotalAdvance();
					else
						left = 0;
					for(int j = 0; j < Lines[i].RunCount(); j++) {
						// The caret goes before the first glyph whose midpoint lies right of P.X,
						// or at the last glyph's index when P.X is beyond them all.
						if(P.X < left + Lines[i].GetGlyph(j).GetAdvance()/2f) {
							return Lines[i].GetGlyph(j).Index;
						} else {
							left += Lines[i].GetGlyph(j).GetAdvance();
						}
					}
					return Lines[i].GetGlyph(Lines[i].RunCount() - 1).Index;
				}
				top = top - h;
			}
			return 0;
		}

		public bool HandleShortcut(int key) {
			NormalizeSelection();
			// Code 37 steps the caret back one, and 38 moves it one past the selection end; both
			// collapse the selection. Codes 1, 2 and 3 copy, paste and cut, and only a paste of
			// non-empty text returns true.
			if(key == 37) {
				if(CaretIndex > 0)
					CaretIndex--;
				SelectionLength = 0;
				return true;
			} else if(key == 38) {
				if(CaretIndex + SelectionLength < GetContent().Length)
					CaretIndex += (SelectionLength + 1);
				SelectionLength = 0;
				return true;
			} else if(key == 1) {
				if(SelectionLength > 0) {
					Clipboard.Clear();
					Clipboard.SetText(GetContent().Substring(CaretIndex, SelectionLength));
				}
			} else if(key == 2) {
				string cb = Clipboard.GetText();
				if(!String.IsNullOrEmpty(cb)) {
					InsertText(cb);
					return true;
				}
			} else if(key == 3) {
				if(SelectionLength > 0) {
					Clipboard.Clear();
					Clipboard.SetText(GetContent().Substring(CaretIndex, SelectionLength));
					DeleteSelection();
				}
			}
			return false;
		}
	}
}
