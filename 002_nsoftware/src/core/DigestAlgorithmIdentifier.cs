using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class DigestAlgorithmIdentifier : ibp41d2 
{
	public DigestAlgorithmIdentifier()
	{
	}
}
}
