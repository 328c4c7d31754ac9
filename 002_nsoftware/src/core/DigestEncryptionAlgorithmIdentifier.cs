using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class DigestEncryptionAlgorithmIdentifier : ibp41d2 
{
	public DigestEncryptionAlgorithmIdentifier() 
	{
	}
}
}
