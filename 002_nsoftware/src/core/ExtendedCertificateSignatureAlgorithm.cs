using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class ExtendedCertificateSignatureAlgorithm : ibp41d2
{
	public ExtendedCertificateSignatureAlgorithm()
	{
	}
}
}
