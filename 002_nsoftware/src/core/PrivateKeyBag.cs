using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class PrivateKeyBag : ibp41du 
	{
		public PrivateKeyBag()
		{
		}

	}
}
