using System;

namespace nsoftware.core
{
	/// <summary>
	/// ThreeDSecureSignatureVerifier under the name the 3-D Secure core ibp41j9 uses to check the
	/// signature of a PARes.
	/// </summary>
	internal class ibp41cw : ThreeDSecureSignatureVerifier
	{
		public static void a(ibp41iz parser, nsoftware.core.j2cs.ibp41d rootCertificates, ref byte[] signingCertificate, bool skipDateCheck)
		{
			Verify(parser, rootCertificates, ref signingCertificate, skipDateCheck);
		}
	}
}
