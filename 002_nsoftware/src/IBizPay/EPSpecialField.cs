/*
 * Wraps one ibp41gz object behind public Name and Value properties. Reads are forwarded directly,
 * and any LibraryException raised by a setter is turned into an IBizPayException. Clone builds a
 * new wrapper around the object returned by the inner b() call. Dispose disposes the inner object
 * if it is IDisposable and then clears the reference.
 */
using System;
using System.ComponentModel;

namespace nsoftware.IBizPay{
[TypeConverter(typeof(ExpandableObjectConverter))] public class EPSpecialField : ICloneable, IDisposable, nsoftware.core.IStringListSource{
  private nsoftware.core.ibp41gz obj = null;
  
  public EPSpecialField() {
    obj = new nsoftware.core.ibp41gz();
  }
  
  public EPSpecialField(string name, string value) {
    obj = new nsoftware.core.ibp41gz(name, value);
  }
  
  internal EPSpecialField(nsoftware.core.ibp41gz obj) {
    this.obj = obj;
  }
  
  
  internal nsoftware.core.ibp41gz Unwrap() {
    return obj;
  }
   
  [DefaultValue("")] public string Name {
    get {
      return obj.c();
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
  
  [DefaultValue("")] public string Value {
    get {
      return obj.a();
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
  
  public void Dispose() {
    if ((object)obj != null && obj is IDisposable) {
      ((IDisposable)obj).Dispose();
    }
    
    obj = null;
  }
   
  public object Clone() {
    return new EPSpecialField((nsoftware.core.ibp41gz)obj.b());
  }
    
  /// <summary>
  /// Forwards to the inner object when it implements IStringListSource; otherwise this yields an
  /// empty array and b() yields false.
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
