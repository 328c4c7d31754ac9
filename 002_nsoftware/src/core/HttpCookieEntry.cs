using ibp41f = nsoftware.core.HttpCookieEntry;
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  // An HTTP cookie (name, value, expiry, domain, path, secure flag).
  internal class HttpCookieEntry {
    private string domain;
    private string expires;
    private string name;
    private string path;
    private bool secure;
    private string value;
    public static ibp41f a(string text) {
      nsoftware.core.j2cs.ibp41d attributes = HeaderAttribute.a(text);
      if (attributes.c() > 0) {
        HeaderAttribute first = (HeaderAttribute) attributes.b(0);
        string cookieName = first.b();
        string cookieValue = first.a();
        string cookieExpires = HeaderAttribute.a(attributes, "expires");
        string cookieDomain = HeaderAttribute.a(attributes, "domain");
        string cookiePath = HeaderAttribute.a(attributes, "path");
        bool cookieSecure = HeaderAttribute.b(attributes, "secure");
        return new ibp41f(cookieName, cookieValue, cookieExpires, cookieDomain, cookiePath, cookieSecure);
      }
      return null;
    }
    public HttpCookieEntry() : this("", "", "", "", "", false) {
    }
    public HttpCookieEntry(string cookieName, string cookieValue, string cookieExpires, string cookieDomain, string cookiePath, bool cookieSecure) {
      name = cookieName;
      value = cookieValue;
      expires = cookieExpires;
      domain = cookieDomain;
      path = cookiePath;
      secure = cookieSecure;
    }
    public string e() {
      return name;
    }
    public string a() {
      return value;
    }
    public string b() {
      return expires;
    }
    public string f() {
      return domain;
    }
    public string c() {
      return path;
    }
    public bool d() {
      return secure;
    }
    // Whether the cookie goes with a request to this host and path: its domain is the host or a
    // parent of it, and its path starts the request's. A server's cookie holds at least that
    // server's name as its domain; one the caller adds without a domain goes to every host.
    public bool Matches(string host, string requestPath) {
      string cookieDomain = domain.StartsWith(".") ? domain.Substring(1).ToLower() : domain.ToLower();
      host = host.ToLower();
      bool domainMatches = cookieDomain.Length == 0 || host.Equals(cookieDomain) || host.EndsWith("." + cookieDomain);
      return domainMatches && (path.Length == 0 || requestPath.StartsWith(path));
    }
    public override bool Equals(object o) {
      if (o is string) {
        return name.Equals(o);
      }
      if (o is ibp41f) {
        ibp41f other = (ibp41f) o;
        return name.Equals(other.name) && domain.Equals(other.domain) && path.Equals(other.path);
      }
      return base.Equals(o);
    }
    public override int GetHashCode() {
      return base.GetHashCode();
    }
    public override string ToString() {
      return name + "=" + value;
    }
  }
}
