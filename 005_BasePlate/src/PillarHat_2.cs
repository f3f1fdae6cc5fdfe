/*
 * MoDataBase shape whose Draw override leaves the geometry unchanged.
 */
using System.Windows.Forms;

namespace BasePlate
{
	class PillarHat_2 : MoDataBase
	{
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		internal override void Draw(Snow.Geometry g)
		{
		}
	}
}
