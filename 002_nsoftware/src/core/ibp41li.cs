/*
 * Library exception with a numeric code, thrown when key import fails.
 */
namespace nsoftware.core {
	internal class ibp41li : LibraryException {
		public ibp41li(int code, string message) : base(code, message) {
		}
	}
}
