/*
 * Undo action that removes its figure from the form's entity collection and returns an
 * AddFigureAction for the same figure as its inverse.
 */
using Forming;
using System.Collections.Generic;
using System.Windows.Forms;
using UndoActions;
using AddFigureActions;

namespace RemoveFigureActions
{
    /// <summary>
    /// 删除图元
    /// </summary>
    class RemoveFigureAction : UndoableAction
    {
        Figure figure;

        internal RemoveFigureAction(Figure target) { figure = target; }

        internal override UndoableAction Apply(Forming.Forming form)
        {
            form.Entitys.Remove(figure);
            return new AddFigureAction(figure);
        }
    }
}
