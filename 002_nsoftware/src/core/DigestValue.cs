/*
 * Gives the digest bytes their own ibp41hi subtype with no members.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class DigestValue : ibp41hi 
{
	public DigestValue() 
	{
	}
}
}
