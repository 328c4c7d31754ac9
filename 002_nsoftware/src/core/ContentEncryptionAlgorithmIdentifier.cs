/*
 * An AlgorithmIdentifier used for the content encryption field of EncryptedContentInfo.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class ContentEncryptionAlgorithmIdentifier : AlgorithmIdentifier {
	public ContentEncryptionAlgorithmIdentifier() {
	}
}
}
