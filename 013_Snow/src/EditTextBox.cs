/*
 * Runs in-place text editing on a drawing canvas. The object holds a working copy of the text with
 * a caret or selection, and turns keyboard and IME messages, arrow keys, clipboard keys and mouse
 * input into edits. It draws the text itself, along with its frame, caret and selection highlight.
 * It works in one of two modes: editing an existing entity built from a GeometryEdit, or
 * collecting a string for a PromptResult. Find, GetInt and DrawString each recompute the layout
 * from the current text through GetBound, so nothing is cached between edits. End closes the edit
 * and returns an undo record only when a changed entity accepts the new text.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Text;
using Grand;
using System.Drawing;
using Rain;

namespace Snow
{
    class EditTextBox
    {
        const int WM_CHAR = 0x0102;
        const int WM_IME_CHAR = 0x0286;

        /// <summary>
        /// Entity being edited; it is null in prompt mode, where Result is set instead, and both
        /// Draw and End branch on it.
        /// </summary>
        internal Entity _entity;

        internal string Text
        {
            get
            {
                return mText;
            }
            set
            {
                mText = value;
            }
        }

        /// <summary>
        /// Passed to GeometryCoust when the entity is drawn; the prompt constructor sets it to 0.
        /// </summary>
        internal int Index = -1;

        /// <summary>
        /// Working text that every edit changes; the Text property reads and writes this same
        /// field.
        /// </summary>
        internal string mText = "";
        /// <summary>
        /// Text as it was when editing began, kept so End can tell whether anything changed.
        /// </summary>
        internal string yText = "";

        internal object Data;
        internal Point3d Point;
        internal double Height;
        internal double Angle;
        internal double Xscale;
        internal int Alignment;
        internal Color Color;
        /// <summary>
        /// When true, '\n' breaks lines in layout, drawing and hit-testing; otherwise it is laid
        /// out and drawn as an ordinary glyph with its own width.
        /// </summary>
        internal bool Multi;

        /// <summary>
        /// Lets Enter insert '\n' in InputText; when false, a carriage return matches none of the
        /// accepted character classes and is left unhandled.
        /// </summary>
        internal bool isMLine = true;

        /// <summary>
        /// A caret is SelectionStart == SelectionEnd. The two may be in either order, because a
        /// drag can end before its anchor, so each method that reads both swaps them into _start
        /// &lt;= _end first.
        /// </summary>
        internal int SelectionEnd;
        internal int SelectionStart;

        /// <summary>
        /// Set only by the prompt constructor; End writes the status and string into it and stops
        /// it.
        /// </summary>
        PromptResult Result;

        public EditTextBox(Entity e, GeometryEdit t)
        {
            // Carriage returns are stripped so every line break is a single '\n', the same form
            // that layout expects and InputText produces.
            yText = t.Text.Replace("\r", "");
            mText = yText;
            Data = t.Data;
            Point = t.Point;
            Height = t.Height;
            Angle = t.Angle;
            Xscale = t.Xscale;
            Alignment = t.Alignment;
            Color = Color.FromArgb(t.R, t.G, t.B);
            Index = t.Index;
            Multi = t.Multi;

            _entity = e;

            // Hidden from the canvas while editing, since the text box draws it. End shows it again.
            _entity.Hidden = true;

            // The whole text starts selected, so the first typed character replaces it.
            SelectionStart = 0;
            SelectionEnd = Text.Length;
        }

        /// <summary>
        /// Prompt-mode editor: it starts empty at pt with text height h, single-line, white, with
        /// an x-scale of 0.7 and no entity.
        /// </summary>
        public EditTextBox(PromptResult result, Point3d pt, double h)
        {
            Result = result;
            yText = "";
            mText = "";
            Data = null;
            Point = pt;
            Height = h;
            Angle = 0;
            Xscale = 0.7;
            Alignment = 0;
            Color = Color.White;
            Index = 0;
            Multi = false;
            _entity = null;


            SelectionStart = 0;
            SelectionEnd = Text.Length;
        }

        /// <summary>
        /// Returns true and edits only for WM_IME_CHAR, and for WM_CHAR carrying Enter, Backspace
        /// or a printable character. Every other message, including other control characters,
        /// returns false with m untouched.
        /// </summary>
        public bool InputText(ref Message m, Keys key)
        {

            if (m.Msg == WM_IME_CHAR)
            {
                string txt = Char.ConvertFromUtf32((int)m.WParam);
                this.SetText(txt);

                // Clearing the message id keeps later handling of m from seeing this character
                // message again.
                m.Msg = 0;

                return true;
            }

            if (m.Msg == WM_CHAR)
            {
                char w = (char)(int)m.WParam;
                if (w == '\r' && isMLine)
                {
                    this.SetText("\n");
                    m.Msg = 0;
                    return true;
                }

                if (w == '\b')
                {
                    m.Msg = 0;
                    this.DeleteText();
                    return true;
                }

                // Only digits, letters, symbols, punctuation and space are inserted; tab and other
                // control codes fall through to return false.
                if (char.IsNumber(w) || char.IsLetter(w) || char.IsSymbol(w) || char.IsPunctuation(w) || w == ' ')
                {
                    string txt = Char.ConvertFromUtf32((int)w).ToString();
                    this.SetText(txt);

                    m.Msg = 0;

                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Inserts txt at the caret, first replacing any selection, and leaves the caret after it.
        /// Example: with "abcd" and the selection running from 3 back to 1, "bc" is removed, "X"
        /// goes in at 1 to give "aXd", and the caret ends at 2.
        /// </summary>
        void SetText(string txt)
        {
            int _start = SelectionStart;
            int _end = SelectionEnd;
            if (_end < _start)
            {
                _end = SelectionStart;
                _start = SelectionEnd;
            }

            // Into empty text the string is simply placed and the caret put after it; the
            // selection is not consulted.
            if (string.IsNullOrEmpty(Text))
            {
                this.Text = txt;
                SelectionEnd = SelectionStart = txt.Length;
                return;
            }

            // DeleteText reads the same selection again, and _start stays valid afterwards because
            // it is the lower bound of the removed range.
            if (_start != _end)
            {
                this.DeleteText();
            }

            this.Text = this.Text.Insert(_start, txt);
            this.SelectionStart = this.SelectionEnd = _start + txt.Length;
        }

        /// <summary>
        /// Backspace behaviour: with a caret it removes the character before the caret, and with a
        /// selection it removes the selected range and leaves the caret at the range's start. A
        /// caret at 0 does nothing.
        /// </summary>
        void DeleteText()
        {
            int _start = SelectionStart;
            int _end = SelectionEnd;
            if (_end < _start)
            {
                _end = SelectionStart;
                _start = SelectionEnd;
            }

            if (_start == 0 && _end == 0) return;
            if (_start == _end)
            {
                this.SelectionStart = this.SelectionEnd = this.SelectionStart - 1;
                this.Text = this.Text.Remove(this.SelectionStart, 1);
                return;
            }

            // _end is clamped to the text length, so a selection that runs past the end removes
            // only existing characters.
            if (_end > this.Text.Length) _end = this.Text.Length;
            Text = Text.Remove(_start, _end - _start);
            SelectionStart = SelectionEnd = _start;
        }

        internal void SelectAll()
        {
            this.SelectionStart = 0;
            this.SelectionEnd = mText.Length;
        }

        /// <summary>
        /// Maps pt into the text's own frame, relative to Point and rotated back by Angle, then
        /// tests it against the padded layout box. pt is passed by ref so the caller gets the local
        /// point back; MouseDown relies on this when it passes pt to GetInt.
        /// </summary>
        bool Find(ref Point3d pt)
        {
            pt.X = pt.X - Point.X;
            pt.Y = pt.Y - Point.Y;
            Matrax3d m = Matrax3d.CreateRotate(new Vector3d(0, 0, 1), -this.Angle);
            pt = m * pt;


            ShxShape[] shx = null;
            double[] ws = null;
            Point2d[] row = null;
            Bound2d box = this.GetBound(ref shx, ref ws, ref row);
            return box.Contain(pt.To2d());
        }

        public bool MouseFind(Point3d pt)
        {
            return Find(ref pt);
        }

        /// <summary>
        /// A click inside places the caret at the hit character and returns false; a click outside
        /// changes nothing and returns true.
        /// </summary>
        public bool MouseDown(Point3d pt)
        {
            if (Find(ref pt))
            {
                this.SelectionStart = this.SelectionEnd = this.GetInt(pt);
                return false;
            }

            return true;
        }
        /// <summary>
        /// Dragging inside moves only SelectionEnd, so SelectionStart keeps the anchor set by
        /// MouseDown. Outside the box it returns false and leaves the selection as it is.
        /// </summary>
        public bool MouseMove(Point3d pt)
        {
            if (Find(ref pt))
            {
                this.SelectionEnd = this.GetInt(pt);

                return true;
            }

            return false;
        }

        /// <summary>
        /// The entity is drawn first, through a GeometryCoust keyed by Index in the entity's own
        /// colour, and the edit overlay is drawn on top of it.
        /// </summary>
        public void Draw(Geometry g)
        {
            if (_entity != null)
            {
                GeometryCoust g1 = new GeometryCoust(g, Index);
                g1.SetColor(_entity.Color);
                _entity.Draw(g1);
            }

            this.DrawString(g);
        }

        Bound2d GetBound(ref ShxShape[] shx, ref double[] ws, ref Point2d[] row)
        {
            double maxWidth;
            double maxHeigth;
            shx = null;
            ws = null;
            // One slot more than there are characters, which is enough for every line even if each
            // character is a newline.
            row = new Point2d[mText.Length + 1];

            int rown = 0;

            double x = 0;
            double max = 0;
            double y = 0;
            double ry = Height * 1.2;

            int i;
            // Empty text leaves shx and ws null and rown at 0, so the box is only the padding
            // around a zero-width area Height tall.
            if (mText.Length > 0)
            {
                shx = new ShxShape[mText.Length];
                ws = new double[mText.Length];
                for (i = 0; i < mText.Length; i++)
                {
                    shx[i] = TextStyle.Default.GetShape(mText[i]);
                    ws[i] = shx[i].GetWidth(Height, Xscale);

                    if (Multi && shx[i].CharIndex == '\n')
                    {
                        row[rown++] = new Point2d(x, y);
                        y -= ry;

                        max = Math.Max(max, x);;
                        x = 0;
                    }
                    else
                    {
                        x += ws[i];
                    }
                }

                max = Math.Max(max, x);;
                // The last line is recorded after the loop, because no newline ends it.
                row[rown++] = new Point2d(x, y);
            }

            double ox = 0;
            double oy = 0;
            maxWidth = max ;
            maxHeigth = Height - y ;
          
            // The low two bits choose the horizontal offset (1 centres on Point, 2 puts the right
            // edge there); the next two bits choose the vertical offset.
            int ox_Align = Alignment & 0x3;
            int oy_Align = Alignment >> 2 & 0x3;
            if (ox_Align == 1)
            {
                ox = -(maxWidth) * 0.5;
            }
            else if (ox_Align == 2)
            {
                ox = -maxWidth;
            }
            // Example with two lines and Height 10: y ends at -12 and maxHeigth is 22. Vertical 1
            // spans -11 to 11 with baselines at 1 and -11. Vertical 2 spans -22 to 0 with
            // baselines at -10 and -22. Otherwise the box spans 0 to 22 with baselines at 12 and
            // 0.
            if (oy_Align == 1)
            {
                oy = -maxHeigth * 0.5;
                y = maxHeigth * 0.5 - Height;
            }
            else if (oy_Align == 2)
            {
                oy = -maxHeigth;
                y = -Height;
            }
            else
            {
                y = -y;
            }

            for (i = 0; i < rown; i++)
            {
                Point2d p = row[i];
                if (ox_Align == 1)
                {
                    p.X = ox + ((maxWidth - p.X) * 0.5);;
                }
                else if (ox_Align == 2)
                {
                    p.X = ox + (maxWidth - p.X);;
                }
                else
                {
                    p.X = ox;
                }
                p.Y += y;

                row[i] = p;
            }

            double o = Height * 0.15;
            return new Bound2d(new Point2d(ox - o, oy - o), new Point2d(ox + maxWidth + o, oy + maxHeigth + o));
        }
        /// <summary>
        /// Draws the overlay in the text's frame: the white box outline, each glyph in Color, a
        /// white caret line, and a translucent fill behind selected runs. Positions come from the
        /// row starts that GetBound computes, so they match what Find and GetInt test against.
        /// </summary>
        void DrawString(Geometry g)
        {
            int _start = SelectionStart;
            int _end = SelectionEnd;
            if (_end < _start)
            {
                _end = SelectionStart;
                _start = SelectionEnd;
            }

            ShxShape[] shx = null;
            double[] ws = null;
            Point2d[] row = null;
            Bound2d box = this.GetBound(ref shx, ref ws, ref row);

            {
                // This push pairs with the PopMatrix at the end, which runs whether or not there
                // is any text.
                g.PushMatrix();
                g.Translated(this.Point);
                g.Rotated(new Vector3d(0, 0, 1), this.Angle);

                g.SetColor(Color.White);
                g.DrawLine(new Point2d(box.X1, box.Y1), new Point2d(box.X2, box.Y1));
                g.DrawLine(new Point2d(box.X2, box.Y1), new Point2d(box.X2, box.Y2));
                g.DrawLine(new Point2d(box.X2, box.Y2), new Point2d(box.X1, box.Y2));
                g.DrawLine(new Point2d(box.X1, box.Y2), new Point2d(box.X1, box.Y1));
            }

            if (shx != null)
            {

                //用于高成器高亮显示.
                double x = row[0].X;
                double y = row[0].Y;
                int rown = 1;

                // _back is the x where the current selected run begins, or NaN when no run is
                // open; wid sums that run's advances.
                double _back = double.NaN;
                double wid = 0;

                for (int i = 0; i < shx.Length; i++)
                {
                    ShxShape shi = shx[i];
                    //交代高亮显示.
                    if (_start == _end && _start == i)
                    {
                        // The caret before character i is a vertical line set 10% of that
                        // character's width to its left, reaching 10% of Height beyond the line at
                        // both ends.
                        double yw = Height * 0.1;
                        double xw = ws[i] * 0.1;
                        g.SetColor(Color.White);
                        g.DrawLine(x - xw, y - yw, x - xw, y + Height + yw);
                    }


                    // A newline ends the line, so any open selection run is filled before moving
                    // to the next row's start. The newline itself is neither drawn nor
                    // highlighted.
                    if (Multi && shi.CharIndex == '\n')
                    {
                        //高亮显示.
                        if (!double.IsNaN(_back))
                        {
                            Fill(_back, y, wid);
                            _back = double.NaN;
                        }


                        x = row[rown].X;
                        y = row[rown].Y;
                        rown++;
                    }
                    else
                    {
                        g.SetColor(Color);
                        shi.GLDraw(new Point2d(x, y), Height, Xscale);

                        // Consecutive selected characters on one line widen the same run.
                        if (_start != _end && i >= _start && i < _end)
                        {
                            if (double.IsNaN(_back))
                            {
                                _back = x;
                                wid = 0;
                            }
                            wid += ws[i];
                        }
                        x += ws[i];
                    }
                }
                // Fills a run that is still open at the end of the text.
                if (!double.IsNaN(_back))
                {
                    Fill(_back, y, wid);
                }
                //交代高亮显示.
                if (_start == _end && _start >= shx.Length)
                {
                    // A caret at or past the end is drawn after the last glyph, a place no
                    // iteration of the character loop reaches.
                    double yw = Height * 0.1;
                    g.SetColor(Color.White);
                    g.DrawLine(x, y - yw, x, y + Height + yw);
                }
            }

            g.PopMatrix();
        }

        /// <summary>
        /// Fills a quad w wide, reaching from y up to 1.2 × Height above it, with blending turned
        /// on only for this quad. It is drawn with direct GL calls rather than through g, and a
        /// zero width draws nothing.
        /// </summary>
        void Fill(double x, double y, double w)
        {
            if (w == 0) return;

            double y0 = y + Height * 1.2;

            GL.glEnable(GL.GL_BLEND);
            GL.glColor4d(0, 0, 255, 0.5);
            GL.glBegin(GL.GL_QUADS);
            GL.glVertex2d(x, y);
            GL.glVertex2d(x, y0);
            GL.glVertex2d(x + w, y0);
            GL.glVertex2d(x + w, y);
            GL.glEnd();
            GL.glDisable(GL.GL_BLEND);
        }

        /// <summary>
        /// When gan is true the edit is committed. The entity is always shown again. RevokeModify is
        /// created before ReceiveInput changes the entity. The method returns null when the text is
        /// unchanged, the edit is cancelled or the input is rejected. In prompt mode,
        /// whitespace-only text leaves the status as it was, and Stop is always called.
        /// </summary>
        public RevokeModify End(bool gan)
        {
            if (_entity != null)
            {
                _entity.Hidden = false;
                if (gan && yText != mText)
                {
                    RevokeModify ret = new RevokeModify(_entity);

                    bool b = _entity.ReceiveInput(Replace(mText), Data);
                    if (b)
                    {
                        _entity.Created();
                        return ret;
                    }
                    return null;
                }
            }
            else if (Result != null)
            {
                if (gan && !string.IsNullOrWhiteSpace(mText))
                {
                    Result.my_Status = PromptStatus.OK;
                    Result.my_StringResult = Replace(mText);
                }

                Result.Stop();
            }
            return null;
        }

        /// <summary>
        /// Maps a point already in the text's local frame to a caret index. It walks the lines top
        /// to bottom and returns the first character whose line bottom (baseline less 0.15 ×
        /// Height) lies below the point and whose midpoint lies right of it. Example: with advances
        /// of 5 from x 0 and pt.X 7, character 0 is skipped (midpoint 2.5) and 1 is returned
        /// (midpoint 7.5).
        /// </summary>
        int GetInt(Point3d pt)
        {
            if (Text == null || Text.Length == 0) return 0;

            ShxShape[] shx = null;
            double[] ws = null;
            Point2d[] row = null;
            this.GetBound(ref shx, ref ws, ref row);
            if (shx == null) return 0;


            double x = row[0].X;
            double y = row[0].Y;
            int rown = 1;

            for (int i = 0; i < shx.Length; i++)
            {
                ShxShape shi = shx[i];
                if (Multi && shi.CharIndex == '\n')
                {
                    // A point on this line but right of every glyph lands on the newline, which
                    // puts the caret at the end of the line.
                    if (pt.Y > (y - Height * 0.15))
                    {
                        return i;
                    }

                    y -= Height * 1.2;
                    x = row[rown++].X;
                }
                else
                {
                    if (pt.Y > (y - Height * 0.15) && pt.X < x + ws[i] * 0.5)
                    {
                        return i;
                    }

                    x += ws[i];
                }
            }

            // A point past every character puts the caret after the last one.
            return Text.Length;
        }

        /// <summary>
        /// Both arrow keys start from the lower end of the selection and collapse it to a caret.
        /// Copy and cut do nothing without a selection and return false; paste returns true only
        /// when it inserted something.
        /// </summary>
        public bool KeyDown(int key)
        {
            int _start = SelectionStart;
            int _end = SelectionEnd;
            if (_end < _start)
            {
                _end = SelectionStart;
                _start = SelectionEnd;
            }

            //向左.
            if (key == 37)
            {
                if (_start > 0) _start--;
                this.SelectionStart = this.SelectionEnd = _start;

                return true;
            }

            //向右.
            if (key == 39)
            {
                // The caret cannot move past the end of the text.
                if (_start < Text.Length) _start++;
                this.SelectionStart = this.SelectionEnd = _start;

                return true;
            }

            //Copy.
            if (key == 1)
            {
                if (_end > _start)
                {
                    System.Windows.Forms.Clipboard.Clear();
                    System.Windows.Forms.Clipboard.SetText(Text.Substring(_start, _end - _start));
                }

                return false;
            }

            //Past.
            if (key == 2)
            {
                string txt = System.Windows.Forms.Clipboard.GetText();
                if (string.IsNullOrEmpty(txt))
                {
                    return false;
                }
                else
                {
                    // Pasted text replaces any selection, just as typed text does.
                    SetText(txt);
                    return true;
                }
            }

            //CUT.
            if (key == 3)
            {
                if (_end > _start)
                {
                    System.Windows.Forms.Clipboard.Clear();
                    System.Windows.Forms.Clipboard.SetText(Text.Substring(_start, _end - _start));
                    // DeleteText removes the same selection that was just copied.
                    DeleteText();
                }

                return false;
            }

            return false;
        }

        /// <summary>
        /// "%%13d" with d from 0 to 4 becomes the character with code 130 + d, and "%%P" becomes
        /// '±'. The "%%13d" tag needs five characters left and "%%P" needs three. For an
        /// unmatched "%%x" one '%' is copied and the second is checked again on the next pass.
        /// </summary>
        string Replace(string txt)
        {
            StringBuilder sb = new StringBuilder(txt.Length);
            for (int i = 0; i < txt.Length; i++)
            {
                char s = txt[i];
                if (s == '%' && i <= txt.Length - 3)
                {
                    if (txt[i + 1] == '%')
                    {
                        if (i + 4 < txt.Length && txt[i + 2] == '1' && txt[i + 3] == '3' &&
                            (txt[i + 4] >= '0' && txt[i + 4] <= '4'))
                        {
                            Int32 gb = 130 + (txt[i + 4] - '0');
                            sb.Append((char)gb);
                            // This skips the four characters after the first '%', and the loop
                            // increment skips the fifth.
                            i += 4;
                        }
                        else if (txt[i + 2] == 'P')
                        {
                            sb.Append('±');
                            i += 2;
                        }
                        else
                        {
                            sb.Append(s);
                        }
                    }
                    else
                    {
                        sb.Append(s);
                    }
                }
                else
                {
                    sb.Append(s);
                }
            }

            return sb.ToString();
        }
    }
}
