/*
 * Holds an algorithm identifier and the raw key data, and on dw also parses that data into
 * publicKey. dv writes only algorithm and keyData, so publicKey plays no part in writing. dw reads
 * both, requires the first key byte to be 0, drops it, and parses the rest as RsaPublicKey or
 * ibp41g4 depending on algorithm.a.a.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * The default subject public key info.
 * <pre>
 *     SubjectPublicKeyInfo ::= SEQUENCE {
 *                                  algorithm AlgorithmIdentifier,
 *                                  publicKey BIT STRING,
 *                            }
 * </pre>
 * where AlgorithmIdentifier is:
 * <pre>
 *     AlgorithmIdentifier ::= SEQUENCE {
 *                                  algorithm OBJECT IDENTIFIER,
 *                                  parameters ANY DEFINED BY algorithm OPTIONAL
 *                             }
 * </pre>
 */
internal class SubjectPublicKeyInfo : ibp41g2
{
	internal AlgorithmIdentifier algorithm = new AlgorithmIdentifier();
	internal ibp41ff keyData = new ibp41ff();
	/// <summary>
	/// publicKey is set only by a successful dw or through property c.
	/// </summary>
	internal ibp41g2 publicKey = null;
	public SubjectPublicKeyInfo()
	{
		ug = 48;
	}
	
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		algorithm.dv(body);
		keyData.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		algorithm.dw(body);
		keyData.dw(body);
		
		byte[]          keyBits = keyData.a;
		if (keyBits[0] != 0)
		{
			throw new LibraryException(225, "Unrecognized public key format.");
		}
		
		// For example, 5 key bytes starting with 0 give a keyBytes of 4 bytes, copied from index 1
		// onward.
		byte[]          keyBytes = new byte[keyBits.Length - 1];
		nsoftware.core.j2cs.ibp41o.a((System.Array)keyBits, 1, (System.Array)keyBytes, 0, keyBytes.Length);

		ibp41de keyStream = new ibp41de(keyBytes);
		
		if (algorithm.a.a.Equals(Oids.RsaEncryption))
		{
			RsaPublicKey key = new RsaPublicKey();
			key.dw(keyStream);
			publicKey = key;
		}
		else if (algorithm.a.a.Equals(Oids.Dsa))
		{
			ibp41g4 key = new ibp41g4();
			key.dw(keyStream);
			publicKey = key;
		}
		else
		{
			// Any other algorithm throws 225 before body.z() runs.
			throw new LibraryException(225, "Unrecognized public key format.");
		}
		
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal AlgorithmIdentifier a { get { return algorithm; } set { algorithm = value; } }
	internal ibp41ff b { get { return keyData; } set { keyData = value; } }
	internal ibp41g2 c { get { return publicKey; } set { publicKey = value; } }
}
}
