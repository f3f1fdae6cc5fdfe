/*
 * Groups undoable actions with a view matrix into one history step. ApplyAll runs each action and
 * stores the inverse it returns in the same slot. It then swaps the stored matrix with the view's
 * current one, so applying the batch again reverses it.
 */
using Forming;
using UndoActions;

namespace ActionBatches
{
    class ActionBatch
    {
        /// <summary>
        /// 矩阵
        /// </summary>
        internal MatrixF Matrix;
        UndoableAction[] actions;

        internal ActionBatch(MatrixF matrix, int count)
        {
            Matrix = matrix;
            actions = new UndoableAction[count];
        }

        internal UndoableAction this[int index]
        {
            get { return actions[index]; }
            set { actions[index] = value; }
        }

        internal void ApplyAll(Forming.Forming form)
        {
            var ms = form.View.Transform;//保存当前视图矩阵
            for (int i = 0; i < actions.Length; i++)
                actions[i] = actions[i].Apply(form);

            form.View.Transform = Matrix;
            Matrix = ms;
        }
    }
}
