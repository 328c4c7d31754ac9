namespace nsoftware.core {
	internal class ibp41li : ibp41gl {
		public ibp41li(int code, string message) : base(code, message) {
		}
	}
}
