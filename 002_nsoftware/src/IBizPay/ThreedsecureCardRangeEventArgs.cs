/*
 * Event arguments carrying a card range's start, end and action as read-only strings, set inside
 * the assembly since only getters are public.
 */
using System;

namespace nsoftware.IBizPay {
public class ThreedsecureCardRangeEventArgs : EventArgs{
  internal string _RangeStart = null;
  public string RangeStart {
    get { return _RangeStart; }
  }
  internal string _RangeEnd = null;
  public string RangeEnd {
    get { return _RangeEnd; }
  }
  internal string _RangeAction = null;
  public string RangeAction {
    get { return _RangeAction; }
  }

  public ThreedsecureCardRangeEventArgs() {}
}
}
