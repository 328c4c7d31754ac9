/*
 * Read-only event arguments for an outgoing data packet: raw bytes, plus a string view decoded
 * from them on each read.
 */
using System;

namespace nsoftware.IBizPay {
public class ThreedsecureDataPacketOutEventArgs : EventArgs{
  internal byte[] _DataPacketB = null;
  public byte[] DataPacketB {
    get { return _DataPacketB; }
  }
  public string DataPacket {
    get { return nsoftware.core.j2cs.StringHelper.FromBytes(DataPacketB); }
  }

  public ThreedsecureDataPacketOutEventArgs() {}
}
}
