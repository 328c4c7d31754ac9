namespace nsoftware.core
{
  // Proxy record: ProxySettings under the names its callers use.
  internal class ibp41h1 : ProxySettings
  {
    public ibp41h1() { }
    public ibp41h1(string server, int port) : base(server, port) { }
    public ibp41h1(string server, int port, string user, string password) : base(server, port, user, password) { }

    internal string nh { get { return authorization; } set { authorization = value; } }

    public int k() { return GetAuthScheme(); }
    public void c(int value) { SetAuthScheme(value); }
    public string f() { return GetAuthorization(); }
    public void c(string value) { SetAuthorization(value); }
    public bool h() { return GetAutoDetect(); }
    public void a(bool value) { SetAutoDetect(value); }
    public string i() { return GetPassword(); }
    public void b(string value) { SetPassword(value); }
    public int g() { return GetPort(); }
    public void b(int value) { SetPort(value); }
    public string d() { return GetServer(); }
    public void a(string value) { SetServer(value); }
    public int j() { return GetSsl(); }
    public void a(int value) { SetSsl(value); }
    public string e() { return GetUser(); }
    public void d(string value) { SetUser(value); }
    public static string b() { return GetSystemProxyServer(); }
    public static bool c() { return IsSystemProxyEnabled(); }
  }
}
