/*
 * An attribute made of a type identifier and a set of values, converted to and from a stream in
 * that order. Like AttributeTypeAndValue, writing ends with content.u() and not content.b(ug).
 * Pkcs12CertStore reads a.a to get the identifier and the first entry of b.a to get the value.
 */
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core 
{
internal class Pkcs9Attribute : ibp41g2 {
	internal AttributeTypeOid attributeType = new AttributeTypeOid();
	internal AttributeValueSet attributeValues = new AttributeValueSet();

	public Pkcs9Attribute() {
		ug = 48;
	}

	public override void dv(ibp41de output) {
		ibp41de content = new ibp41de();

		attributeType.dv(content);
		attributeValues.dv(content);

		content.u();

		output.a(content.i(), content.m(), content.r(), content.o());
	}

	public override void dw(ibp41de input) {
		ibp41de content = input.x();
		c(content);

		attributeType.dw(content);
		attributeValues.dw(content);

		content.z();
	}
	// Field names as the callers use them (declaration order).
	internal AttributeTypeOid a { get { return attributeType; } set { attributeType = value; } }
	internal AttributeValueSet b { get { return attributeValues; } set { attributeValues = value; } }
}
}
