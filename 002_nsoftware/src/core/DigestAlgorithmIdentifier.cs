/*
 * Gives the digest algorithm its own AlgorithmIdentifier subtype with no added members.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class DigestAlgorithmIdentifier : AlgorithmIdentifier 
{
	public DigestAlgorithmIdentifier()
	{
	}
}
}
