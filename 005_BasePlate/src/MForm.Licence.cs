/*
 * Part of MForm: the static constructor calls CheckProgram.StartCheck and then sets the static
 * thread and path fields, while dl loads arr and sh through ReadAll and Xh and sets stat from
 * comparisons of two arr entries.
 */
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace BasePlate
{
	public partial class MForm : Form
	{
		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		private void dl()
		{
			this.arr = ReadAll();
			this.sh = Xh();
			if (this.arr[1] == StringTable.Get(26698))
			{
				this.stat = 0;
			}
			if (this.arr[2] != StringTable.Get(26704))
			{
				this.stat = 3;
			}
		}

		[MethodImplAttribute(MethodImplOptions.NoInlining)]
		static MForm()
		{
			CheckProgram.StartCheck();
			MForm.myThread = null;
			MForm.localPath = StringTable.Get(26720);
			MForm.fileName = StringTable.Get(26750);
		}
	}
}
