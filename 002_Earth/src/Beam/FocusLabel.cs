/*
 * Empty class in Earth.Beam; it declares no fields or members.
 */
namespace Earth.Beam
{
	public class FocusLabel
	{

	}
}
