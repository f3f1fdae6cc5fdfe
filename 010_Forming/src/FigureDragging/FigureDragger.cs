/*
 * Moves one figure with the mouse. Begin records the target, the press point and a saved view
 * matrix. MoveTo rebuilds a translated clone as a preview and hides the original. DrawPreview
 * paints that preview, or the target before any move. Finish applies the translation through the
 * figure's own drag handler, recording history first and discarding the entry if the drag is
 * refused.
 */
using Forming;
using System;
using System.Windows.Forms;
using Rendering;

namespace FigureDragging
{
    /// <summary>
    /// 移动图元
    /// </summary>
    class FigureDragger
    {
        internal Forming.Forming Editor;
        internal Figure Target;
        private Figure preview;
        internal Pointf Origin;
        Pointf current;
        internal MatrixF matrix;

        internal FigureDragger(Forming.Forming form) { Editor = form; }

        internal void Begin(Figure figure, Pointf origin, MatrixF savedMatrix)
        {
            preview = null;
            Target = figure;
            Origin = origin;
            matrix = savedMatrix;
        }

        internal void DrawPreview(GraphicsRenderer renderer)
        {
            if (Target == null)
                return;
            // Before the first MoveTo there is no preview, so the untouched target is drawn in
            // render mode 1.
            var s = preview == null ? Target : preview;
            renderer.RenderMode = 1;
            renderer.SetColor(s.Color);
            s.InvokeDraw(renderer);
            renderer.RenderMode = 0;
        }

        internal void MoveTo(Pointf point)
        {
            current = point;
            if (Target == null)
                return;

            // Bit 1 hides the figure: DrawFigures skips figures with either low bit set, and
            // DrawContent skips grips whose owner has bit 1, so only the preview is visible while
            // dragging.
            Target.flags |= 1;
            var v = point - Origin;
            // A fresh clone is taken on each move and translated by the full offset from Origin,
            // so offsets never accumulate; for example Origin (0,0), then (3,4), then (5,5) gives
            // a preview moved by (5,5).
            preview = Target.Clone();
            var m = MatrixF.Translation(v.X, v.Y);
            preview.Transform(m);
        }

        internal bool Finish()
        {
            if (Target == null)
                return false;

            if (preview != null)
            {
                // A non-null preview means MoveTo already set bit 1, so the XOR clears it again.
                Target.flags ^= 1;
                var v = current - Origin;
                if (v.X != 0 || v.Y != 0)
                {
                    var m = MatrixF.Translation(v.X, v.Y);
                    // The history entry is recorded with the matrix saved at Begin and before
                    // InvokeDrag changes the figure.
                    Editor.History.RecordFigures(matrix, new Figure[] { Target });
                    // Any result other than true counts as refused, and DiscardUndo then follows
                    // the entry just added.
                    if (Target.InvokeDrag(m, new Editor(Editor)) == true)
                    {
                        // The target's old grips are dropped and collected again because their
                        // positions moved with the figure.
                        Editor.Grips.RemoveAll(grip => grip.Owner.Equals(Target));
                        Editor.CollectGrips(Target);
                    }
                    else
                    {
                        Editor.History.DiscardUndo();
                    }
                }
            }
            // Returns true whenever a target existed, even for a zero-length move, so OnMouseUp
            // still redraws and the hidden flag is gone.
            Target = null;
            preview = null;
            return true;
        }
    }
}
