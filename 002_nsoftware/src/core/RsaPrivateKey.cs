/*
 * Holds an RSA private key as a version, eight ibp41g4 values in fixed order and an optional
 * OtherPrimeInfos list. dv writes the eight values after version, and adds otherPrimeInfos only
 * when otherPrimeInfos.b() holds. dw reads the same values back in the same order, and treats a
 * trailing element with body.d() of 48 as OtherPrimeInfos.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class RsaPrivateKey : ibp41g2 {
	internal CmsVersion version = new CmsVersion();
	internal ibp41g4 modulus = new ibp41g4();
	internal ibp41g4 publicExponent = new ibp41g4();
	internal ibp41g4 privateExponent = new ibp41g4();
	internal ibp41g4 prime1 = new ibp41g4();
	internal ibp41g4 prime2 = new ibp41g4();
	internal ibp41g4 exponent1 = new ibp41g4();
	internal ibp41g4 exponent2 = new ibp41g4();
	internal ibp41g4 coefficient = new ibp41g4();
	internal OtherPrimeInfos otherPrimeInfos = new OtherPrimeInfos();
	
	public RsaPrivateKey() 
	{
		ug = (byte)48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		// Every value is written and read in declaration order, so swapping two lines in dv or dw
		// would misplace every later value.
		version.dv(body);
		modulus.dv(body);
		publicExponent.dv(body);
		privateExponent.dv(body);
		prime1.dv(body);
		prime2.dv(body);
		exponent1.dv(body);
		exponent2.dv(body);
		coefficient.dv(body);
		if (otherPrimeInfos.b())
		{
			// a(48) is applied before each dv of the optional list, matching the ug that
			// OtherPrimeInfos sets on itself.
			otherPrimeInfos.a(48);
			otherPrimeInfos.dv(body);
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		version.dw(body);
		modulus.dw(body);
		publicExponent.dw(body);
		privateExponent.dw(body);
		prime1.dw(body);
		prime2.dw(body);
		exponent1.dw(body);
		exponent2.dw(body);
		coefficient.dw(body);
		if (body.d() == 48)
		{
			otherPrimeInfos.a(true);
			otherPrimeInfos.dw(body);
		}
		else
		{
			otherPrimeInfos.a(false);
		}
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal CmsVersion a { get { return version; } set { version = value; } }
	/// <summary>
	/// Properties a to j follow declaration order: b is modulus, d is privateExponent, e and f are
	/// prime1 and prime2, and i is coefficient.
	/// </summary>
	internal ibp41g4 b { get { return modulus; } set { modulus = value; } }
	internal ibp41g4 c { get { return publicExponent; } set { publicExponent = value; } }
	internal ibp41g4 d { get { return privateExponent; } set { privateExponent = value; } }
	internal ibp41g4 e { get { return prime1; } set { prime1 = value; } }
	internal ibp41g4 f { get { return prime2; } set { prime2 = value; } }
	internal ibp41g4 g { get { return exponent1; } set { exponent1 = value; } }
	internal ibp41g4 h { get { return exponent2; } set { exponent2 = value; } }
	internal ibp41g4 i { get { return coefficient; } set { coefficient = value; } }
	internal OtherPrimeInfos j { get { return otherPrimeInfos; } set { otherPrimeInfos = value; } }
}
}
