/*
 * Reuses PrivateKeyInfo unchanged under a separate bag type.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class PrivateKeyBag : PrivateKeyInfo 
	{
		public PrivateKeyBag()
		{
		}

	}
}
