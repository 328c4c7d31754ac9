/*
 * Pairs a CmsVersion with an EncryptedContentInfo. dv writes both into one body finished with
 * b(ug), and dw reads them back from input.x() in the same order before z.
 */
namespace nsoftware.core
{
internal class EncryptedData : ibp41g2 
{
	internal CmsVersion version = new CmsVersion();
	/// <summary>
	/// ContentInfo.dw builds this type when the content type equals Oids.Pkcs7EncryptedData.
	/// </summary>
	internal EncryptedContentInfo encryptedContentInfo = new EncryptedContentInfo();
	public EncryptedData()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		version.dv(body);
		encryptedContentInfo.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
	}

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		version.dw(body);
		encryptedContentInfo.dw(body);
		body.z();
	}
	// Field names as the callers use them (declaration order).
	internal CmsVersion a { get { return version; } set { version = value; } }
	internal EncryptedContentInfo b { get { return encryptedContentInfo; } set { encryptedContentInfo = value; } }
}
}
