/*
 * Read-only event arguments carrying a single SSL status message string.
 */
using System;

namespace nsoftware.IBizPay {
public class ThreedsecureSSLStatusEventArgs : EventArgs{
  internal string _Message = null;
  public string Message {
    get { return _Message; }
  }

  public ThreedsecureSSLStatusEventArgs() {}
}
}
