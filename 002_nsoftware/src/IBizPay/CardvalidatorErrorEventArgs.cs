/*
 * OnError payload. Its internal fields are set only inside this assembly.
 */
using System;

namespace nsoftware.IBizPay {
  public class CardvalidatorErrorEventArgs : EventArgs {
    internal int _ErrorCode = 0;
    internal string _Description = null;
    public int ErrorCode { get { return _ErrorCode; } }
    public string Description { get { return _Description; } }
  }
}
