/*
 * Gives the digested-data algorithm a separate AlgorithmIdentifier subtype with no added members.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class DigestedDataAlgorithmIdentifier : AlgorithmIdentifier 
{
	public DigestedDataAlgorithmIdentifier() 
	{
	}
}
}
