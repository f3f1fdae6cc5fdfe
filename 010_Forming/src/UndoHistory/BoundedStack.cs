/*
 * Fixed-capacity stack of 30 action batches. Pop returns null when empty, and Push onto a full
 * stack shifts every entry down, dropping the oldest.
 */
using ActionBatches;

namespace UndoHistory {
	class BoundedStack {
		private ActionBatch[] stack;
		private int pos;

		public ActionBatch Pop() {
			if(pos == -1)
				return null;
			ActionBatch ret = stack[pos];
			pos--;
			return ret;
		}

		public void Push(ActionBatch e) {
			pos++;
			if(pos == stack.Length){
				pos--;
				for(int i=0;i<stack.Length-1;i++){
					stack[i] = stack[i+1];
				}
			}
			stack[pos] = e;
		}

		public BoundedStack() {
			stack = new ActionBatch[30];//queue length
			pos = -1;
		}
	}
}
