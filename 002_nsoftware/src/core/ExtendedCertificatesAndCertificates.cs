/*
 * Holds a set of certificate choices under ug 49, and SignedData changes its ug to 160 and writes
 * it only when present. dv writes each entry in list order into one body. dw refills a fresh list
 * with ExtendedCertificateOrCertificate items until body.n() holds.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core
{
/**
 * a ExtendedCertificatesAndCertificates object
 * <pre>
 * ExtendedCertificatesAndCertificates ::= SET OF ExtendedCertificateOrCertificate
 * ExtendedCertificateOrCertificate ::= CHOICE {
 *     certificate [0] IMPLICIT Certificate
 *     extendedCertificate [1] IMPLICIT ExtendedCertificate }
 * </pre>
 */
internal class ExtendedCertificatesAndCertificates : ibp41g2 
{
	internal nsoftware.core.j2cs.ibp41d certificates = new nsoftware.core.j2cs.ibp41d();
	public ExtendedCertificatesAndCertificates() 
	{
		ug = (byte)49;
	}
	
	public override void dv(ibp41de output)
	{
		ibp41de body = new ibp41de();
		int index = 0;
		while (index < certificates.c())
		{			
			if (!(certificates.d(index) is ibp41g2))
				throw new LibraryException(222, "Type validation error in ExtendedCertificatesAndCertificates.");
			
			((ExtendedCertificateOrCertificate)certificates.d(index)).dv(body);
			
			index++;
		}
		body.b(ug);
		output.a(body.i(), body.m(), body.r(), body.o());			
	}
	public override void dw(ibp41de input)
	{
		ibp41de body = input.x();
		c(body);
		// Each item decides for itself whether it is a Certificate or an ExtendedCertificate, so
		// one set may mix both.
		certificates = new nsoftware.core.j2cs.ibp41d();
		while(!body.n())
		{
			ExtendedCertificateOrCertificate item = new ExtendedCertificateOrCertificate();
			item.dw(body);
			certificates.Add(item);
		}
		body.z();
	}
}
}
