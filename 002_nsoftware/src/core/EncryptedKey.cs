/*
 * Names the ibp41hi type that holds a RecipientInfo's encrypted key.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class EncryptedKey : ibp41hi {
	public EncryptedKey() {
	}
}
}
