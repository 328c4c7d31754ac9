/*
 * Gives a value its own ibp41g4 subtype with no members of its own.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class IntegerValue : ibp41g4 
{
	public IntegerValue()
	{
	}
}
}
