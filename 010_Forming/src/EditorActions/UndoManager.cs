/*
 * Keeps bounded undo and redo histories of action batches for the parent Forming object. Undo and
 * Redo pop the top batch of one stack, apply it to the parent and push it onto the other.
 */
using Forming;
using ActionBatches;
using SnapshotActions;
using UndoHistory;

namespace EditorActions {
	class UndoManager {
		private Forming.Forming f;//reference to parent

		private BoundedStack undo;
		private BoundedStack redo;

		public UndoManager(Forming.Forming f) {
			undo = new BoundedStack();
			redo = new BoundedStack();
			this.f = f;
		}

		public void DiscardUndo() {
			undo.Pop();
		}

		public void ClearHistory(){
			undo = new BoundedStack();
			redo = new BoundedStack();
		}

		public void RecordFigures(MatrixF matrix,params Figure[] fs){
			ActionBatch e = new ActionBatch(matrix,fs.Length);
			for(int i=0;i<fs.Length;i++){
				e[i] = new SnapshotAction(fs[i]);
			}
			PushAction(e);
		}

		public void PushAction(ActionBatch e) {
			undo.Push(e);
			// Any new action drops the redo history, because those batches no longer follow from
			// the current state.
			redo = new BoundedStack();
		}

		public void Undo() {
			ActionBatch e = undo.Pop();
			if(e == null)
				return;
			e.ApplyAll(f);
			redo.Push(e);
		}

		public void Redo() {
			ActionBatch e = redo.Pop();
			if(e == null)
				return;
			e.ApplyAll(f);
			undo.Push(e);
		}
	}
}
