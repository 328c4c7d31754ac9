namespace nsoftware.Sys.Internal.Private { 
using System;
using System.Threading;
using nsoftware.Sys.Internal.Public;

internal partial class SspiClient {
  // Returns the next token to be sent, computed from the token the server sent (input).
  private static byte[] a(string target, byte[] input, bool option, ref Public.ibp41a credentials, ref Public.ibp41a context) {
    uint attrrcv = 0; uint attrrsp = 0; ulong expiry = 0;
    byte[] data = null;

    const int BUFSIZE = 1024; // max data received from InitializeSecurityContext
    byte[] recvdata = new byte[BUFSIZE];

    Monitor.Enter(target);
    try { // critical section
      unsafe {
        fixed(byte* pinput = input, pdata = recvdata) {
          Public.ibp41r _snd;
          _snd.c = pinput; _snd.b = 2; _snd.a = input.Length;

          Public.ibp41c snd;
          snd.b = 1; snd.c = &_snd; snd.a = 0;

          Public.ibp41r _rcv;
          _rcv.c = pdata; _rcv.b = 2; _rcv.a = recvdata.Length;

          Public.ibp41c rcv;
          rcv.b = 1; rcv.c = &_rcv; rcv.a = 0;

          int secstatus = SspiNative.InitializeSecurityContext(credentials, context, target, attrrcv, 0, 16, &snd, 0, context, &rcv, ref attrrsp, ref expiry);
          if (secstatus < 0) {
            string msg = String.Format("Could not initialize security context ({0:X8}): {1}", secstatus, ibp41m.a(secstatus));
            throw new SystemException(msg);
          }

          if (_rcv.a != 0) {
            data = new byte[_rcv.a];
            Array.Copy(recvdata, 0, data, 0, data.Length);
          }
        }
      }
    }
    finally {
      Monitor.Exit(target);
    }
    return data;
  }
}
}
