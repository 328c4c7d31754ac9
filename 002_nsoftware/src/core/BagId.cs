/*
 * Gives the bag identifier its own ibp41dh subtype, adding no members.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class BagId : ibp41dh 
	{
		public BagId()
		{
		}
	}
}
