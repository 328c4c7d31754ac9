/*
 * Names the ibp41hi type that Pkcs12CertStore tests for to find unencrypted content.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class DataContent : ibp41hi {
	public DataContent() {
	}
}
}
