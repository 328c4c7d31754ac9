using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class DigestedDataAlgorithmIdentifier : ibp41d2 
{
	public DigestedDataAlgorithmIdentifier() 
	{
	}
}
}
