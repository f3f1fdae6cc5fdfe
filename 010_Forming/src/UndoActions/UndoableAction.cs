/*
 * Base of undo steps: Apply performs the step on a form and returns the action that reverses it.
 */
using System.Windows.Forms;

namespace UndoActions
{
    abstract class UndoableAction
    {
        abstract internal UndoableAction Apply(Forming.Forming form);
    }
}
