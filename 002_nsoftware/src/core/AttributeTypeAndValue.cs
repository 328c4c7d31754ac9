/*
 * Pairs an attribute type identifier with a value of any ibp41g2 kind. It converts the pair to and
 * from a stream, type first and value second.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class AttributeTypeAndValue : ibp41g2 {
	internal AttributeTypeOid attributeType = new AttributeTypeOid();
	internal ibp41g2 attributeValue = new ibp41g2();

	public AttributeTypeAndValue() {
		ug = 48;
		attributeValue.b(false);
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		attributeType.dv(content);
		attributeValue.dv(content);

		// The sibling classes call content.b(ug) at this step, but this class calls content.u(),
		// so the ug set in the constructor is not passed here.
		content.u();

		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		attributeType.dw(content);
		attributeValue.dw(content);
		attributeValue.b(content);

		content.z();
	}
	// Field names as the callers use them (declaration order).
	internal AttributeTypeOid a { get { return attributeType; } set { attributeType = value; } }
	internal ibp41g2 b { get { return attributeValue; } set { attributeValue = value; } }
}
}
