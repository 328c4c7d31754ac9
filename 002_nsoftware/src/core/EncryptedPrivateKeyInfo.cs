/*
 * Pairs an encryption algorithm with encrypted bytes. dv writes both into one body finished with
 * b(ug), and dw reads them back in the same order.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/// <summary>
/// SafeBag.dw reads this type as bagValue whenever bagId equals Oids.ShroudedKeyBag.
/// </summary>
internal class EncryptedPrivateKeyInfo : ibp41g2  {
	internal EncryptionAlgorithmIdentifier encryptionAlgorithm   = new EncryptionAlgorithmIdentifier();
	internal ibp41hi encryptedData   = new ibp41hi();

	public EncryptedPrivateKeyInfo()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		encryptionAlgorithm.dv(body);
		encryptedData.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }
	
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);

		encryptionAlgorithm.dw(body);
		encryptedData.dw(body);
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal EncryptionAlgorithmIdentifier a { get { return encryptionAlgorithm; } set { encryptionAlgorithm = value; } }
	internal ibp41hi b { get { return encryptedData; } set { encryptedData = value; } }
}
}
