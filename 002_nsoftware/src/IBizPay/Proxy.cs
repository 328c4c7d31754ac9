/*
 * Wraps one ibp41h1 object and exposes its proxy settings as typed properties. Reads come straight
 * from the inner object, and setters rethrow any LibraryException as IBizPayException. AuthScheme
 * and SSL are held as integers inside and cast to and from their enums at this boundary. Clone
 * wraps a clone of the inner object, and Dispose disposes the inner object when it is IDisposable
 * and then clears it.
 */
using System;
using System.ComponentModel;

namespace nsoftware.IBizPay{
[TypeConverter(typeof(ExpandableObjectConverter))] public class Proxy : ICloneable, IDisposable, nsoftware.core.IStringListSource{
  private nsoftware.core.ibp41h1 obj = null;
  
  public Proxy() {
    obj = new nsoftware.core.ibp41h1();
  }
  
  public Proxy(string server, int port) {
    obj = new nsoftware.core.ibp41h1(server, port);
  }
  
  public Proxy(string server, int port, string user, string password) {
    obj = new nsoftware.core.ibp41h1(server, port, user, password);
  }
  
  /// <summary>
  /// Keeps the given object itself, so this Proxy and any other holder of it, such as a ProxyList
  /// entry, read and change the same settings.
  /// </summary>
  internal Proxy(nsoftware.core.ibp41h1 obj) {
    this.obj = obj;
  }
  
  internal nsoftware.core.ibp41h1 Unwrap() {
    return obj;
  }
   
  /// <summary>
  /// The enum cast does not check range, so an integer from the inner object with no matching
  /// ProxyAuthSchemes member comes back as that raw value.
  /// </summary>
  [DefaultValue(ProxyAuthSchemes.authBasic)] public ProxyAuthSchemes AuthScheme {
    get {
      return (ProxyAuthSchemes)obj.k();
    }
    set {
      try {
        obj.c((int)value);
      }
      catch (nsoftware.core.LibraryException exc) {
        throw new IBizPayException(exc);
      }
    }
  }
  
  [DefaultValue(false)] public bool AutoDetect {
    get {
      return obj.h();
    }
    set {
      try {
        obj.a(value);
      }
      catch (nsoftware.core.LibraryException exc) {
        throw new IBizPayException(exc);
      }
    }
  }
  
  [DefaultValue("")] public string Password {
    get {
      return obj.i();
    }
    set {
      try {
        obj.b(value);
      }
      catch (nsoftware.core.LibraryException exc) {
        throw new IBizPayException(exc);
      }
    }
  }
  
  [DefaultValue(80)] public int Port {
    get {
      return obj.g();
    }
    set {
      try {
        obj.b(value);
      }
      catch (nsoftware.core.LibraryException exc) {
        throw new IBizPayException(exc);
      }
    }
  }
  
  [DefaultValue("")] public string Server {
    get {
      return obj.d();
    }
    set {
      try {
        obj.a(value);
      }
      catch (nsoftware.core.LibraryException exc) {
        throw new IBizPayException(exc);
      }
    }
  }
  
  [DefaultValue(ProxySSLTypes.psAutomatic)] public ProxySSLTypes SSL {
    get {
      return (ProxySSLTypes)obj.j();
    }
    set {
      try {
        obj.a((int)value);
      }
      catch (nsoftware.core.LibraryException exc) {
        throw new IBizPayException(exc);
      }
    }
  }
  
  [DefaultValue("")] public string User {
    get {
      return obj.e();
    }
    set {
      try {
        obj.d(value);
      }
      catch (nsoftware.core.LibraryException exc) {
        throw new IBizPayException(exc);
      }
    }
  }
  
  public void Dispose() {
    if ((object)obj != null && obj is IDisposable) {
      ((IDisposable)obj).Dispose();
    }
    
    obj = null;
  }
   
  public object Clone() {
    return new Proxy((nsoftware.core.ibp41h1)obj.Clone());
  }
    
  /// <summary>
  /// When the inner object does not implement IStringListSource, this reports an empty array and
  /// b() reports false.
  /// </summary>
  string[] nsoftware.core.IStringListSource.a() {
    if (obj is nsoftware.core.IStringListSource) {
      return ((nsoftware.core.IStringListSource)obj).a();
    }
    else return new string[0];
  }

  bool nsoftware.core.IStringListSource.b() {
    if (obj is nsoftware.core.IStringListSource) {
      return ((nsoftware.core.IStringListSource)obj).b();
    }
    else return false;
  }
}}
