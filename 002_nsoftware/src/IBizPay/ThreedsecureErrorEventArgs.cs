/*
 * Read-only event arguments reporting an error as a numeric code and a text description.
 */
using System;

namespace nsoftware.IBizPay {
public class ThreedsecureErrorEventArgs : EventArgs{
  internal int _ErrorCode = 0;
  public int ErrorCode {
    get { return _ErrorCode; }
  }
  internal string _Description = null;
  public string Description {
    get { return _Description; }
  }

  public ThreedsecureErrorEventArgs() {}
}
}
