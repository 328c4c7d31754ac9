/*
 * Wraps single native security calls for code that holds managed arrays. Each method pins the
 * caller's byte array or structs and builds ibp41c descriptors whose ibp41r entries point into the
 * pinned memory. It then makes one call and returns the raw status. Buffer arrays belong to the
 * caller and are left as they stand after the call, which CopyExtraData relies on when it reads
 * buffers[0] and buffers[1] after ContinueContext. Output tokens come back in a ref ibp41r, which
 * BufferToArray copies into managed memory and FreeBuffer hands to FreeContextBuffer.
 */
namespace nsoftware.Sys.Internal.Private { 
using System;
using nsoftware.Sys.Internal.Public;

internal partial class SspiHelper {

  // Internal methods

  /// <summary>
  /// Applies a control token to the security context.
  /// </summary>
  internal static unsafe int ApplyControlToken(ref Public.ibp41r buffer, ref Public.ibp41a context) {
    uint none = 1;
    Public.ibp41c desc = default(Public.ibp41c);
    // The caller's buffer is pinned so the one-entry descriptor can point at it, and it is filled
    // with the four bytes of a local uint holding 1.
    fixed(Public.ibp41r* pdata = &buffer) {
      buffer.c = (byte*)&none; buffer.b = 2; buffer.a = sizeof(uint);

      desc.b = 1; desc.c = pdata; desc.a = 0;
    
      return Public.ibp41i.ams(context, ref desc);
    }
  }

  internal static unsafe int EncryptMessage(byte[] data, int headerLength, int trailerLength, int messageLength, Public.ibp41a context) {
    // data must hold header, message and trailer back to back; for example, header 5, message 100
    // and trailer 36 place the entries at offsets 0, 5 and 105 and need at least 141 bytes. The
    // fourth entry stays empty.
    Public.ibp41r[] bufs = new Public.ibp41r[4];
    fixed(byte* ptr = data) {
      bufs[0].a = headerLength;
      bufs[0].b = 7;
      bufs[0].c = ptr;

      bufs[1].a = messageLength;
      bufs[1].b = 1;
      bufs[1].c = ptr + headerLength;

      bufs[2].a = trailerLength;
      bufs[2].b = 6;
      bufs[2].c = ptr + headerLength + messageLength;

      bufs[3].a = 0;
      bufs[3].b = 0;
      bufs[3].c = null;

      Public.ibp41c enc;
      enc.a = 0; enc.b = 4;

      fixed(Public.ibp41r* penc = bufs) {
        enc.c = penc;
        int err = Public.ibp41i.amr(context, 0, &enc, 0);
        if (err < 0) {
          string msg = "Error encrypting data: " + ibp41m.a(err);
          throw new Public.ibp41f(msg);
        }
      }
      // Sums the three lengths as they stand after the call, so with the numbers above and no
      // change the result is 141.
      return bufs[0].a + bufs[1].a + bufs[2].a;
    }
  }

  internal static unsafe int InitializeContext(Public.ibp41a credentials, string target, uint contextReq, ref uint contextAttr, ref ulong expiry, ref Public.ibp41a context, ref Public.ibp41r output) {
    Public.ibp41c desc = default(Public.ibp41c);

    output.c = null; output.b = 2; output.a = 0;

    fixed(Public.ibp41r* ptr = &output) {
      desc.b = 1; desc.c = ptr; desc.a = 0;
  
      // With no existing context, a new object receives it while null is still passed as the
      // existing context. Either way the caller's variable ends up holding newContext, even when r
      // is an error.
      Public.ibp41a newContext = context;
      if (newContext == null) newContext = new Public.ibp41a();
      int r = SspiNative.InitializeSecurityContext(credentials,
                      context,
                      target,
                      contextReq,
                      0, // Reserved1
                      16, // TARGET_DATA_REP.SECURITY_NATIVE_DREP
                      null, // input
                      0, // Reserved2
                      newContext,
                      &desc,
                      ref contextAttr,
                      ref expiry);
      context = newContext;
      return r;
    }
  }

  internal static unsafe IntPtr BufferPointer(Public.ibp41r buffer) {
    return (IntPtr)buffer.c;
  }

  internal static unsafe void FreeBuffer(Public.ibp41r buffer) {
    SspiNative.FreeContextBuffer(buffer.c);
  }

  internal static unsafe byte[] BufferToArray(Public.ibp41r buffer) {
    byte[] data = new byte[buffer.a];
    fixed(byte* pdata = data) Win32Native.CopyMemory(pdata, buffer.c, buffer.a);
    return data;
  }

  internal static unsafe int ContinueContext(byte[] data, Public.ibp41r[] buffers, uint contextReq, Public.ibp41a credentials, bool server, int end, int offset, ref Public.ibp41r output, ref Public.ibp41a context, ref uint contextAttr, ref ulong expiry) {
    Public.ibp41c msg, xc;
    int status;

    fixed(byte* pdata = data) {
      // buffers needs at least two entries. The first covers data from offset up to end, so offset
      // 10 and end 250 give 240 bytes starting at data[10]; the second entry is cleared.
      buffers[0].a = end - offset;
      buffers[0].b = 2;
      buffers[0].c = pdata + offset;

      buffers[1].a = 0;
      buffers[1].b = 0;
      buffers[1].c = null;

      fixed(Public.ibp41r* bufs = buffers) {
        msg.b = 2; msg.c = bufs; msg.a = 0;

        output.c = null; output.b = 2; output.a = 0;

        fixed(Public.ibp41r* pxmit = &output) {
          xc.b = 1; xc.c = pxmit; xc.a = 0;

          Public.ibp41a newContext = context;
          if (newContext == null) newContext = new Public.ibp41a();

          // When server is true, AcceptSecurityContext is called; otherwise
          // InitializeSecurityContext is called with a null target name.
          if (server) {
            status = SspiNative.AcceptSecurityContext(credentials, context, &msg, contextReq, 16, newContext, &xc, ref contextAttr, ref expiry);
          }
          else {
            status = SspiNative.InitializeSecurityContext(credentials, context, (string)null, contextReq, 0, 16, &msg, 0, newContext, &xc, ref contextAttr, ref expiry);
          }

          context = newContext;
        }
      }
    }
    return(status);
  }

  internal static unsafe void CopyExtraData(byte[] data, Public.ibp41r[] buffers, ref int position) {
    fixed(byte* pdata = data) {
      // When the second entry has type 5 and a nonzero length, the last buffers[1].a bytes of the
      // region in buffers[0] are copied to data at position. With lengths 240 and 40, that is the
      // final 40 bytes, and position grows by 40.
      if ((buffers[1].b == 5) && (buffers[1].a > 0)) {
        byte* src = buffers[0].c + buffers[0].a - buffers[1].a;

        Win32Native.CopyMemory(pdata + position, src, buffers[1].a);
        position += buffers[1].a;
      }
    }
  }

  internal static unsafe int QueryConnectionInfo(Public.ibp41a context, ref Public.ibp41b info) {
    fixed(Public.ibp41b* p = &info) {
      return SspiNative.QueryContextAttributes(context, 90, p);
    }
  }

  internal static unsafe int QueryStreamSizes(Public.ibp41a context, ref Public.ibp41s sizes) {
    fixed(Public.ibp41s* p = &sizes) {
      return SspiNative.QueryContextAttributes(context, 4, p);
    }
  }

  internal static unsafe int QueryRemoteCertificate(Public.ibp41a context, ref IntPtr certificate) {
    // The incoming value of certificate is the pointer's starting value; the call receives the
    // address of the local pointer, and whatever it writes there is handed back through
    // certificate.
    Public.ibp41x* ctx = (Public.ibp41x*) certificate;
    int res = SspiNative.QueryContextAttributes(context, 83, &ctx);
    certificate = (IntPtr) ctx;
    return res;
  }

  internal static unsafe bool VerifyChainPolicy(string serverName, IntPtr chain, uint authType, int flags, ref Public.ibp41d status) {
    fixed(char* pname = serverName) {
      ibp41c ce;
      ce.a = sizeof(ibp41c); ce.b = authType; ce.c = 0;
      // When the high bit of flags is set, no server name is passed; a null serverName also pins
      // to a null pointer.
      ce.d = (flags & 0x80000000) != 0 ? (char*) null : pname;

      ibp41e policy;
      policy.a = sizeof(ibp41e); policy.b = flags; policy.c = &ce;

      status.a = sizeof(Public.ibp41d); status.b = 0; status.c = 0; status.d = 0; status.e = null;

      fixed(Public.ibp41d* ptr = &status) {
        return ibp41d.CertVerifyCertificateChainPolicy((void*)4, (void*)chain, &policy, ptr);
      }
    }
  }

  internal static unsafe int DecryptMessage(Public.ibp41r[] buffers, Public.ibp41a context, byte[] data, int offset, int end) {
    Public.ibp41c bufs;
    fixed(byte* pdata = data) {
      // buffers needs at least four entries: the first covers data from offset to end, and the
      // other three are cleared before the call.
      buffers[0].a = end - offset;
      buffers[0].b = 1;
      buffers[0].c = pdata + offset;

      buffers[1].a = 0;
      buffers[1].b = 0;
      buffers[1].c = null;

      buffers[2].a = 0;
      buffers[2].b = 0;
      buffers[2].c = null;

      buffers[3].a = 0;
      buffers[3].b = 0;
      buffers[3].c = null;

      bufs.b = 4; bufs.c = null; bufs.a = 0;
  
      fixed(Public.ibp41r* p = buffers) {
        bufs.c = p;
        return Public.ibp41i.amq(context, &bufs, 0, null);
      }
    }
  }

}
}
