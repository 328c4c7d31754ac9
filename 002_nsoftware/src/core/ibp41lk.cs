namespace nsoftware.core {
	/// <summary>
	/// A header field: name (b) and value (a). a(string) adds a continuation
	/// line to the value; b(string) compares the name, ignoring case.
	/// </summary>
	internal class ibp41lk {
	    private string name;
	    private string value;

	    public ibp41lk(string name, string value) {
	        this.name = (name == null) ? "" : name;
	        this.value = (value == null) ? "" : value;
	    }

	    public string a() {
	        return value;
	    }

	    public void a(string continuation) {
	        value = (value.Length == 0) ? continuation : value + " " + continuation;
	    }

	    public string b() {
	        return name;
	    }

	    public bool b(string other) {
	        return string.Compare(name, other, System.StringComparison.OrdinalIgnoreCase) == 0;
	    }
	}
}
