/*
 * An AlgorithmIdentifier used for the key encryption field of RecipientInfo.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class KeyEncryptionAlgorithmIdentifier : AlgorithmIdentifier {
	public KeyEncryptionAlgorithmIdentifier() {
	}
}
}
