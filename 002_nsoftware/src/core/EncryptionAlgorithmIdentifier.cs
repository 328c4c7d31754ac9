using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class EncryptionAlgorithmIdentifier : ibp41d2  {
	public EncryptionAlgorithmIdentifier()
	{
	}
}
}
