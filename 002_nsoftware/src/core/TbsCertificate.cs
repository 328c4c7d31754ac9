using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class TbsCertificate : ibp41g2 
{
	internal ibp41ih version = new ibp41ih(160);
	internal ibp41gq serialNumber = new ibp41gq();
	internal ibp41d2 signature = new ibp41d2();
	internal ibp41i7 issuer = new ibp41i7();
	internal Validity validity = new Validity();
	internal ibp41i7 subject = new ibp41i7();
	internal SubjectPublicKeyInfo subjectPublicKeyInfo = new SubjectPublicKeyInfo();
	internal ibp41ju issuerUniqueId = new ibp41ju();
	internal ibp41ju subjectUniqueId = new ibp41ju();
	internal ibp41ju extensions = new ibp41ju();
	public TbsCertificate()
	{
		ug = 48;
		issuerUniqueId.a(161);
		subjectUniqueId.a(162);
		extensions.a(163);
		issuerUniqueId.a(false);
		subjectUniqueId.a(false);
		extensions.a(false);
		version.xg = new ibp41eb();
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		version.dv(body);
		serialNumber.dv(body);
		signature.dv(body);
		issuer.dv(body);
		validity.dv(body);
		subject.dv(body);
		subjectPublicKeyInfo.dv(body);

		body.b(ug);

		bool absent = !issuerUniqueId.b();
		if (!absent) {
			issuerUniqueId.a(161);
			issuerUniqueId.dv(body);
		}

		absent = !subjectUniqueId.b();
		if (!absent) {
			subjectUniqueId.a(162);
			subjectUniqueId.dv(body);
		}

		absent = !extensions.b();
		if (!absent) {
			extensions.a(163);
			extensions.dv(body);
		}
		
		output.a(body.i(), body.m(), body.r(), body.o());
    }

	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);

		bool absent = !(body.d() == 160);
		if (!absent) {
			version.dw(body);
		} else {
			version.a(false);
		}

		serialNumber.dw(body);
		signature.dw(body);
		issuer.dw(body);
		validity.dw(body);
		subject.dw(body);
		subjectPublicKeyInfo.dw(body);

		absent = !(body.d() == 161);
		if (!absent) {
			issuerUniqueId.a(true);
			issuerUniqueId.dw(body);
		}

		absent = !(body.d() == 162);
		if (!absent) {
			subjectUniqueId.a(true);
			subjectUniqueId.dw(body);
		}

		absent = !(body.d() == 163);
		if (!absent) {
			extensions.a(true);
			extensions.dw(body);
		}
		
		body.z();
	}
}
}
