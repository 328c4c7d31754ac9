/*
 * Gives the signer's encrypted digest its own ibp41hi subtype with no members.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class EncryptedDigest : ibp41hi 
{
	public EncryptedDigest() 
	{
	}
}
}
