namespace nsoftware.core
{
  // Card validation engine: CreditCardValidator under the names its callers use.
  internal class ibp41g8 : CreditCardValidator
  {
    public static string c(string number) { return NormalizeCardNumber(number); }
    public static int b(string number) { return DetectCardType(number); }

    public string h() { return GetCardNumber(); }
    public void f(string value) { SetCardNumber(value); }
    public int e() { return GetExpMonth(); }
    public void b(int value) { SetExpMonth(value); }
    public int g() { return GetExpYear(); }
    public void a(int value) { SetExpYear(value); }
    public string a() { return GetTrackData(); }
    public void e(string value) { SetTrackData(value); }
    public int b() { return GetCardType(); }
    public string j() { return GetCardTypeDescription(); }
    public bool c() { return GetDigitCheckPassed(); }
    public bool f() { return GetDateCheckPassed(); }
    public int l() { return GetTrackType(); }
    public string d() { return GetCardholderName(); }
    public void i() { Reset(); }
    public void k() { Validate(); }
  }
}
