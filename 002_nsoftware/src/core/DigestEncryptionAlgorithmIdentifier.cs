/*
 * Gives the digest encryption algorithm a distinct AlgorithmIdentifier subtype without new
 * members.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class DigestEncryptionAlgorithmIdentifier : AlgorithmIdentifier 
{
	public DigestEncryptionAlgorithmIdentifier() 
	{
	}
}
}
