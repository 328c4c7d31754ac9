/*
 * Names the ibp41hw type used for the version fields of EnvelopedData and RecipientInfo.
 */
using nsoftware.core;

namespace nsoftware.core 
{
internal class CmsVersion : ibp41hw {
	public CmsVersion() {
	}
}
}
