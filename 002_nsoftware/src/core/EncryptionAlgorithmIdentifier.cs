/*
 * Gives the encryption algorithm its own AlgorithmIdentifier subtype with no members.
 */
using nsoftware.core.j2cs;

namespace nsoftware.core
{
internal class EncryptionAlgorithmIdentifier : AlgorithmIdentifier  {
	public EncryptionAlgorithmIdentifier()
	{
	}
}
}
