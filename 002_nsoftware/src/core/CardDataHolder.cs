using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
internal class CardDataHolder : ibp41hm { 
	private ibp41fu owner;
	private ibp41g8 card = new ibp41g8();
	
	/// <summary><p>Constructor for CardDataHolder.</p></summary>
	public CardDataHolder(object source, object parent) : base(parent) {
		if (source is ibp41fu) {
			owner = (ibp41fu)source;
		}

		try {
		   Reset();
		} catch (ibp41gl) {}
	}
	
	public void Reset() { card.i(); }
	public void Clear() { card.k(); }
	public int GetIntValue1() { return card.e(); }
	public string GetStringValue1() { return card.h(); }
	public bool GetFlag1() { return card.c(); }
	public bool GetFlag2() { return card.f(); }
	public int GetIntValue2() { return card.b(); }
	public string GetStringValue2() { return card.j(); }
	public int GetIntValue3() { return card.g(); }
	public int GetIntValue4() { return card.l(); }
	public string GetStringValue3() { return card.a(); }
	public void SetStringValueA(string value) { card.f(value); }
	public void SetIntValueA(int value) { card.b(value); }
	public void SetIntValueB(int value) { card.a(value); }
	public void SetStringValueB(string value) { card.e(value); }
	
	protected internal override string cw(ibp41w field) {
		if (field.a("NameOnCard")) {
			if (field.a()) return card.d();
		}
		return base.cw(field);
	}
}
}
