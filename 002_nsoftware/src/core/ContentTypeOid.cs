/*
 * Names the ibp41dh type used as the content type of EncryptedContentInfo.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class ContentTypeOid : ibp41dh {
	public ContentTypeOid() {
	}
}
}
