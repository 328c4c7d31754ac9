namespace nsoftware.core
{
	internal class ibp41bt
	{
		internal string a = ibp41d4.hx;
		internal ExtendedCertificateOrCertificate b = null;
		public ibp41bt()
		{
		}
	}
}
