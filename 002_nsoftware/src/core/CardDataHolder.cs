/*
 * Wraps one card instance and forwards every public call to it, through either the generically
 * named getters and setters or the short-named members that reach its validation, expiry, number,
 * type and track accessors. Construction keeps source as owner when it is an ibp41fu, then resets
 * the card. NameOnCard settings are answered from the card, and all other settings go to
 * TimedComponent.
 */
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
internal class CardDataHolder : TimedComponent { 
	private ibp41fu owner;
	private ibp41g8 card = new ibp41g8();
	
	/// <summary><p>Constructor for CardDataHolder.</p></summary>
	public CardDataHolder(object source, object parent) : base(parent) {
		// A source of any other type, or null, leaves owner null.
		if (source is ibp41fu) {
			owner = (ibp41fu)source;
		}

		// A LibraryException from Reset is swallowed, so the holder is still built when the first
		// reset fails.
		try {
		   Reset();
		} catch (LibraryException) {}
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
	
	// The card members under the names the Cardvalidator component calls them by.
	public void k() { Reset(); }
	public void d() { card.Validate(); }
	public int e() { return card.GetExpMonth(); }
	public void b(int value) { card.SetExpMonth(value); }
	public int a() { return card.GetExpYear(); }
	public void a(int value) { card.SetExpYear(value); }
	public string h() { return card.GetCardNumber(); }
	public void b(string value) { card.SetCardNumber(value); }
	public int f() { return card.GetCardType(); }
	public string b() { return card.GetCardTypeDescription(); }
	public bool j() { return card.GetDateCheckPassed(); }
	public bool c() { return card.GetDigitCheckPassed(); }
	public string g() { return card.GetTrackData(); }
	public void a(string value) { card.SetTrackData(value); }
	public int i() { return card.GetTrackType(); }

	protected internal override string cw(ConfigSetting field) {
		if (field.a("NameOnCard")) {
			// The card's value is used only when field.a() is true; otherwise the lookup falls
			// through to the base class.
			if (field.a()) return card.d();
		}
		return base.cw(field);
	}
}
}
