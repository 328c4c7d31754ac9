/*
 * The set of RecipientInfo records inside EnvelopedData.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class RecipientInfoSet : ibp41g2 {
	internal j2cs.ibp41d recipientInfos = new j2cs.ibp41d();

	public RecipientInfoSet() {
		ug = 49;
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		int i = 0;
		for (; i < recipientInfos.c(); i++) {
			// Only RecipientInfo objects may be placed in recipientInfos. Any other object raises
			// error 222 when writing.
			if (!(recipientInfos.d(i) is RecipientInfo)) throw new LibraryException(222, "Type validation error in RDNSequence.");
			((RecipientInfo) recipientInfos.d(i)).dv(content);
		}

		content.b(ug);
		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		// Reading starts a new list and adds one RecipientInfo per item until content.n() is true.
		recipientInfos = new j2cs.ibp41d();
		while (!content.n()) {
			RecipientInfo recipientInfo = new RecipientInfo();
			recipientInfo.dw(content);
			recipientInfos.Add(recipientInfo);
		}

		content.z();
	}
}
}
