/*
 * Names the ibp41g4 type used for certificate serial numbers; it adds no members.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class CertificateSerialNumber : ibp41g4 {
	public CertificateSerialNumber() {
	}
}
}
