/*
 * Declares an internal subclass of ibp41hi that adds no members.
 */
using nsoftware.core.j2cs;


namespace nsoftware.core
{
internal class PrivateKeyOctets : ibp41hi {
	/// <summary>
	/// Does nothing beyond the implicit ibp41hi base constructor call.
	/// </summary>
	public PrivateKeyOctets() {
	}
}
}
