/*
 * Holds a version, an algorithm, the key bytes and an optional attribute set marked 160. dv writes
 * attributes only when attributes.b() holds. dw reads them only when the next body.d() is 160, and
 * otherwise calls attributes.a(false).
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class PrivateKeyInfo : ibp41g2 
{
	internal CmsVersion version = new CmsVersion();
	internal PrivateKeyAlgorithmIdentifier privateKeyAlgorithm = new PrivateKeyAlgorithmIdentifier();
	internal PrivateKeyOctets privateKey = new PrivateKeyOctets();
	internal AttributeSet attributes = new AttributeSet();
	public PrivateKeyInfo()
	{
		ug = (byte)48;
		// The constructor calls attributes.a(false) and sets ug to 160, the same state dw leaves
		// when no 160 element follows.
		attributes.a(false);
		attributes.ug = (byte)160;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		version.dv(body);
		privateKeyAlgorithm.dv(body);
		privateKey.dv(body);
		if (attributes.b())
		{
			// a(160) is repeated just before dv, matching the ug set in the constructor.
			attributes.a(160);
			attributes.dv(body);
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		version.dw(body);
		privateKeyAlgorithm.dw(body);
		privateKey.dw(body);
		if (body.d() == 160)
		{
			attributes.a(true);
			attributes.dw(body);
		}
		else
		{
			attributes.a(false);
		}
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal CmsVersion a { get { return version; } set { version = value; } }
	internal PrivateKeyAlgorithmIdentifier b { get { return privateKeyAlgorithm; } set { privateKeyAlgorithm = value; } }
	internal PrivateKeyOctets c { get { return privateKey; } set { privateKey = value; } }
	internal AttributeSet d { get { return attributes; } set { attributes = value; } }
}
}
