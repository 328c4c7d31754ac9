/*
 * Names the ibp41dh type used for attribute types; it adds no members.
 */
using nsoftware.core;

namespace nsoftware.core 
{
internal class AttributeTypeOid : ibp41dh {
	public AttributeTypeOid() {
	}

}
}
