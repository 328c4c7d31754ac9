namespace nsoftware.core
{
  // EPCustomer record: a TextRecord whose fields hold, in order, Address, Aggregate, City, Country,
  // Email, Fax, FirstName, FullName, Id, LastName, Phone, State and Zip.
  internal class ibp41ki : TextRecord
  {
    public string b() { return GetField01(); }
    public void k(string value) { SetField01(value); }
    public string d() { return GetField02(); }
    public void n(string value) { SetField02(value); }
    public string n() { return GetField03(); }
    public void b(string value) { SetField03(value); }
    public string l() { return GetField04(); }
    public void d(string value) { SetField04(value); }
    public string k() { return GetField05(); }
    public void g(string value) { SetField05(value); }
    public string g() { return GetField06(); }
    public void c(string value) { SetField06(value); }
    public string c() { return GetField07(); }
    public void m(string value) { SetField07(value); }
    public string f() { return GetField08(); }
    public void a(string value) { SetField08(value); }
    public string m() { return GetField09(); }
    public void l(string value) { SetField09(value); }
    public string o() { return GetField10(); }
    public void i(string value) { SetField10(value); }
    public string a() { return GetField11(); }
    public void e(string value) { SetField11(value); }
    public string h() { return GetField12(); }
    public void h(string value) { SetField12(value); }
    public string e() { return GetField13(); }
    public void j(string value) { SetField13(value); }
    // The second street line: the customer record has no field for it.
    public string j() { return GetUnusedField(); }
    public object i() { return Clone(); }
  }
}
