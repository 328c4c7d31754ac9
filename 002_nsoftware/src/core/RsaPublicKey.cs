/*
 * Holds an RSA public key as modulus and publicExponent. dv writes them in that order into one
 * body finished with b(ug), and dw reads them back in the same order.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * The RSAPublicKey object.
 * <pre>
 * RSAPublicKey ::= SEQUENCE {
 *                                  modulus INTEGER, --n
 *                                  publicExponent INTEGER, --e 
 *                      }
 * </pre>
 * <p>This object is used to encode RSA Public Keys.
 *
 */
internal class RsaPublicKey : ibp41g2
{
	/// <summary>
	/// SubjectPublicKeyInfo.dw builds this type when the algorithm equals Oids.RsaEncryption, and
	/// reads both values from a stream made of the key bytes.
	/// </summary>
	internal ibp41g4 modulus = new ibp41g4();
	internal ibp41g4 publicExponent = new ibp41g4();
	public RsaPublicKey()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		modulus.dv(body);
		publicExponent.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		modulus.dw(body);
		publicExponent.dw(body);
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal ibp41g4 a { get { return modulus; } set { modulus = value; } }
	internal ibp41g4 b { get { return publicExponent; } set { publicExponent = value; } }
}
}
