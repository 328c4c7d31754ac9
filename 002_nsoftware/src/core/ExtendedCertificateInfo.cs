/*
 * Combines a version, a Certificate and an ibp41ju attribute value. dv writes them in that order
 * into one body finished with b(ug), and dw reads them back in the same order.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class ExtendedCertificateInfo : ibp41g2
{
	internal CmsVersion version   = new CmsVersion();
	internal Certificate certificate     = new Certificate();
	internal ibp41ju attributes  = new ibp41ju();
	
	public ExtendedCertificateInfo()
	{
		ug = 48;
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		version.dv(body);
		certificate.dv(body);
		attributes.dv(body);
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		version.dw(body);
		certificate.dw(body);
		attributes.dw(body);
		body.z();
	}
}
}
