namespace nsoftware.core {
	// Type of TimedComponent's transport slot; no member is called through it.
	internal class ibp41jq {
	}
}
