/*
 * Gives the extended certificate's signature algorithm its own AlgorithmIdentifier subtype without
 * members.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class ExtendedCertificateSignatureAlgorithm : AlgorithmIdentifier
{
	public ExtendedCertificateSignatureAlgorithm()
	{
	}
}
}
