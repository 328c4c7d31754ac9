/*
 * Holds a version, a digest algorithm and an inner ContentInfo. dv writes them in that order into
 * one body finished with b(ug), and dw reads them back in the same order.
 */
namespace nsoftware.core
{
/**
 * Message digest data object.
 * 
 * @see "PKCS7 - Cryptographic Message Syntax"
 */
internal class DigestedData : ibp41g2 
{
	internal CmsVersion version = new CmsVersion();
	internal DigestedDataAlgorithmIdentifier digestAlgorithm = new DigestedDataAlgorithmIdentifier();
	/// <summary>
	/// The nested ContentInfo picks its own content class by type identifier when its dw runs.
	/// </summary>
	internal ContentInfo contentInfo = new ContentInfo();
	public DigestedData()
	{
		ug = (byte)48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		version.dv(body);
		digestAlgorithm.dv(body);
		contentInfo.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		version.dw(body);
		digestAlgorithm.dw(body);
		contentInfo.dw(body);
		body.z();
	}
}
}
