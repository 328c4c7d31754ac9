/*
 * Gives the private key algorithm its own AlgorithmIdentifier subtype, which PrivateKeyInfo reads
 * and writes between version and privateKey.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * The AlgorithmIdentifier object.
 * <pre>
 *  AlgorithmIdentifier ::= SEQUENCE {
 *                              algorithm OBJECT IDENTIFIER,
 *                              parameters ANY DEFINED BY algorithm OPTIONAL }
 * </pre>
 */
internal class PrivateKeyAlgorithmIdentifier : AlgorithmIdentifier 
{
	public PrivateKeyAlgorithmIdentifier() 
	{
	}
}
}
