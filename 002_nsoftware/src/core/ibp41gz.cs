namespace nsoftware.core
{
  // EPSpecialField record: a NamedValue under the names its callers use.
  internal class ibp41gz : NamedValue
  {
    public ibp41gz() { }
    public ibp41gz(string name, string value) : base(name, value) { }

    public string c() { return GetName(); }
    public void b(string name) { SetName(name); }
    public string a() { return GetValue(); }
    public void a(string value) { SetValue(value); }
    public object b() { return Clone(); }
  }
}
