/*
 * Base for shapes that draw themselves onto a Snow Geometry.
 */
using Snow;

namespace BasePlate
{
	abstract class MoDataBase
	{
		internal abstract void Draw(Geometry g);
	}
}
