/*
 * Pairs a name with a byte array. The constructor keeps the given array, while setValue stores
 * what TextUtil.h returns. Clone makes a shallow copy, so a clone shares the same array.
 */
namespace nsoftware.core{using System;

/** Named binary value. */
class ibp41ew : System.ICloneable {
	private string name = "";
	private byte[] value = new byte[0];

	public ibp41ew(string name, byte[] value) {
		this.name = name;
		this.value = value;
	}
		
	public string getName() {
		return name;
	}
		
	public byte[] getValue() {
		return value;
	}

	public void setValue(byte[] value) {
		this.value = TextUtil.h(value);
	}
		
	public object Clone() {
		return MemberwiseClone();
	}

	// Names the certificate uses.
	public string b() { return getName(); }
	public byte[] a() { return getValue(); }
	public void a(byte[] value) { setValue(value); }
}
}
