/*
 * Holds one of two alternatives, a Certificate or an ExtendedCertificate, and adds no wrapping of
 * its own. dv hands output straight to whichever is set, and dw picks the alternative from
 * input.d().
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * ExtendedCertificateOrCertificate ::= CHOICE {
 *     certificate Certificate,
 *     extendedCertificate [0] ExtendedCertificate }
 */
internal class ExtendedCertificateOrCertificate : ibp41ji
{
	internal Certificate certificate = null;
	internal ExtendedCertificate extendedCertificate = null;
	public ExtendedCertificateOrCertificate()
	{
	}

	public override void dv(ibp41de output)
	{
		// When both fields are set, certificate wins because it is checked first.
		if (certificate == null && extendedCertificate == null)
			throw new LibraryException(226, "None of the choices were specified in ExtendedCertificateOrCertificate.");

		if (certificate != null)
		{
			certificate.dv(output);
		}
		else
		{
			extendedCertificate.dv(output);
		}
	}

	public override void dw(ibp41de input)
	{
		// Both fields are cleared first, so the choice from an earlier dw never survives, not even
		// when this dw throws.
		certificate = null;
		extendedCertificate = null;
		// 160 selects ExtendedCertificate and 48 selects Certificate. Any other value throws 222
		// with both fields left null.
		if (input.d() == 160)
		{
			extendedCertificate = new ExtendedCertificate();
			extendedCertificate.dw(input);
		}
		else if (input.d() == 48)
		{
			certificate = new Certificate();
			certificate.dw(input);
		}
		else
		{
			throw new LibraryException(222, "Unrecognized ASN type found in ExtendedCertificateOrCertificate.");
		}
	}
	// Field names as the callers use them (declaration order).
	internal Certificate a { get { return certificate; } set { certificate = value; } }
	internal ExtendedCertificate b { get { return extendedCertificate; } set { extendedCertificate = value; } }
}
}
