/*
 * Reads one entry from a Packet: a type number into a, a length, and then that many bytes into b;
 * the NTLM reader stops at type 0.
 */
using System.Windows.Forms;
using nsoftware.Sys.Internal.Public;
using nsoftware.Sys.Internal.Signatures;
using nsoftware.core.j2cs;

namespace nsoftware.core {
  internal class ibp41ag {
    public int a = 0;
    public byte[] b = ibp41x.ho;
    internal ibp41ag(Packet buffer) {
      a = buffer.f();
      int length = buffer.f();
      b = buffer.e(length);
    }
  }
}
