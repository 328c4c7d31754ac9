/*
 * Event arguments describing a server certificate during SSL authentication: encoded bytes with a
 * decoded string view, subject, issuer and status are read-only, while Accept is the one value a
 * handler can write.
 */
using System;

namespace nsoftware.IBizPay {
public class ThreedsecureSSLServerAuthenticationEventArgs : EventArgs{
  internal byte[] _CertEncodedB = null;
  public byte[] CertEncodedB {
    get { return _CertEncodedB; }
  }
  public string CertEncoded {
    get { return nsoftware.core.j2cs.StringHelper.FromBytes(CertEncodedB); }
  }
  internal string _CertSubject = null;
  public string CertSubject {
    get { return _CertSubject; }
  }
  internal string _CertIssuer = null;
  public string CertIssuer {
    get { return _CertIssuer; }
  }
  internal string _Status = null;
  public string Status {
    get { return _Status; }
  }
  /// <summary>
  /// Starts false, so Accept reads false unless a handler or code inside the assembly sets it.
  /// </summary>
  internal bool _Accept = false;
  public bool Accept {
    get { return _Accept; }
    set { _Accept = value; }
  }

  public ThreedsecureSSLServerAuthenticationEventArgs() {}
}
}
