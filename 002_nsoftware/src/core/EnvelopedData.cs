/*
 * Converts enveloped data to and from a stream in a fixed order: version, then the set of
 * recipient records, then the encrypted content info. Unlike its siblings it has no short-name
 * properties, so callers reach the parts through its internal fields.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class EnvelopedData : ibp41g2 {
	internal CmsVersion version = new CmsVersion();
	internal RecipientInfoSet recipientInfos = new RecipientInfoSet();
	internal EncryptedContentInfo encryptedContentInfo = new EncryptedContentInfo();

	public EnvelopedData() {
		ug = 48;
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		version.dv(content);
		recipientInfos.dv(content);
		encryptedContentInfo.dv(content);

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		version.dw(content);
		recipientInfos.dw(content);
		encryptedContentInfo.dw(content);

		content.z();
	}
}
}
