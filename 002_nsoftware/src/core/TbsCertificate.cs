/*
 * Holds the signed part of a certificate: an optional version wrapped in ExplicitTagged 160, the
 * serial number, signature algorithm, issuer, validity, subject and public key info, and three
 * optional ibp41ju parts marked 161, 162 and 163. dv writes each optional part only when its b()
 * holds. dw looks at body.d() to decide whether each optional part is there.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class TbsCertificate : ibp41g2 
{
	internal ExplicitTagged version = new ExplicitTagged(160);
	internal CertificateSerialNumber serialNumber = new CertificateSerialNumber();
	internal AlgorithmIdentifier signature = new AlgorithmIdentifier();
	internal X500Name issuer = new X500Name();
	internal Validity validity = new Validity();
	internal X500Name subject = new X500Name();
	internal SubjectPublicKeyInfo subjectPublicKeyInfo = new SubjectPublicKeyInfo();
	internal ibp41ju issuerUniqueId = new ibp41ju();
	internal ibp41ju subjectUniqueId = new ibp41ju();
	internal ibp41ju extensions = new ibp41ju();
	public TbsCertificate()
	{
		ug = 48;
		// Each optional part gets its value through a(161), a(162) or a(163) and starts with
		// a(false), and dv repeats the value call before writing.
		issuerUniqueId.a(161);
		subjectUniqueId.a(162);
		extensions.a(163);
		issuerUniqueId.a(false);
		subjectUniqueId.a(false);
		extensions.a(false);
		version.xg = new CmsVersion();
	}

	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		// version is written only when version.b() holds, so without it the body starts with
		// serialNumber.
		if (version.b())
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

		// When no 160 element leads the body, version gets a(false) and serialNumber is read
		// first.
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

		// The checks run in the order 161, 162, 163, the order dv writes these parts, so each must
		// follow the one before it.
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
	// Field names as the callers use them (declaration order).
	internal ExplicitTagged a { get { return version; } set { version = value; } }
	/// <summary>
	/// Properties a to j follow declaration order, with c returning the signature algorithm and g
	/// the SubjectPublicKeyInfo.
	/// </summary>
	internal CertificateSerialNumber b { get { return serialNumber; } set { serialNumber = value; } }
	internal AlgorithmIdentifier c { get { return signature; } set { signature = value; } }
	internal X500Name d { get { return issuer; } set { issuer = value; } }
	internal Validity e { get { return validity; } set { validity = value; } }
	internal X500Name f { get { return subject; } set { subject = value; } }
	internal SubjectPublicKeyInfo g { get { return subjectPublicKeyInfo; } set { subjectPublicKeyInfo = value; } }
	internal ibp41ju h { get { return issuerUniqueId; } set { issuerUniqueId = value; } }
	internal ibp41ju i { get { return subjectUniqueId; } set { subjectUniqueId = value; } }
	internal ibp41ju j { get { return extensions; } set { extensions = value; } }
}
}
