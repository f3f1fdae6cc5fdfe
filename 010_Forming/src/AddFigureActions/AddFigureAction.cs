/*
 * Undo action that adds its figure back to the form's entity collection and returns a
 * RemoveFigureAction for the same figure as its inverse.
 */
using Forming;
using UndoActions;
using RemoveFigureActions;

namespace AddFigureActions
{
    /// <summary>
    /// 添加图元
    /// </summary>
    class AddFigureAction : UndoableAction
    {
        Figure figure;

        internal AddFigureAction(Figure target) { figure = target; }

        internal override UndoableAction Apply(Forming.Forming form)
        {
            form.Entitys.Add(figure);
            return new RemoveFigureAction(figure);
        }
    }
}
