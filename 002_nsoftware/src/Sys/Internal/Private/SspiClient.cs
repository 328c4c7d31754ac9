/*
 * Drives the client side of a security handshake. GetToken makes sure a credentials and context
 * pair exists, acquiring a fresh pair through AcquireCredentials when either is null. It then
 * builds the first token itself, or hands non-empty input to a. The caller owns the pair and
 * passes it by ref through every method, so any replacement made here lands in the caller's
 * variables. ResetHandles and ReleaseHandles are the only places that pass the old objects to
 * DeleteSecurityContext and h.
 */
namespace nsoftware.Sys.Internal.Private { 
using System;
using System.ComponentModel;
using System.Threading;
using nsoftware.Sys.Internal.Public;

[EditorBrowsable(EditorBrowsableState.Never)]
internal partial class SspiClient : SspiNative {
  // Internal methods

  // Releases any existing handles and allocates new credential and context handles.
  internal static void ResetHandles(ref Public.ibp41a credentials, ref Public.ibp41a context) {
    // Each old object is released before it is replaced, and either argument may be null.
    if (context != null) SspiNative.DeleteSecurityContext(context);
    context = new Public.ibp41a();
    if (credentials != null) SspiNative.h(credentials);
    credentials = new Public.ibp41a();
  }
  /// <summary>
  /// Unlike ResetHandles, this leaves both variables null, so the next GetToken acquires new
  /// credentials.
  /// </summary>
  internal static void ReleaseHandles(ref Public.ibp41a credentials, ref Public.ibp41a context) {
    if (context != null) {
      SspiNative.DeleteSecurityContext(context);
      context = null;
    }
    if (credentials != null) {
      SspiNative.h(credentials);
      credentials = null;
    }
  }

  // Acquires credentials when needed and returns the token to be sent.
  internal static byte[] GetToken(string package, string target, byte[] input, bool option, ref Public.ibp41a credentials, ref Public.ibp41a context) {
    if ((credentials == null) || (context == null)) AcquireCredentials(package, ref credentials, ref context);
    // input must not be null; an empty array selects the first-token path.
    return (input.Length == 0) ? GetInitialToken(target, ref credentials, ref context) : a(target, input, option, ref credentials, ref context);
  }

  private static void AcquireCredentials(string package, ref Public.ibp41a credentials, ref Public.ibp41a context) {
    int ret = 0;
    // Resetting first also releases the surviving half of a pair, since GetToken calls this when
    // only one of the two is null.
    ResetHandles(ref credentials, ref context);
    ibp41m.b();
  
    // Obtain an outbound credentials handle for the security package.
    unsafe { ulong expiry = 0; ret = SspiNative.AcquireCredentialsHandle(null, package, 2, null, null, 0, 0, credentials, (void*)(&expiry)); }

    // A nonzero result becomes a SystemException whose message shows the code as eight hex digits.
    if (ret != 0) {
      string msg = String.Format("Could not acquire security credentials ({0:X8}): {1}", ret, ibp41m.a(ret));
      throw new SystemException(msg);
    }
  }

  // Returns the first token of data to be sent.
  private static byte[] GetInitialToken(string target, ref Public.ibp41a credentials, ref Public.ibp41a context) {
    uint attrrcv = 0; uint attrrsp = 0; ulong expiry = 0;
    byte[] data = null;

    const int BUFSIZE = 1024; // max data received from InitializeSecurityContext
    byte[] recvdata = new byte[BUFSIZE];

    // Calls that pass the same string object as target run one at a time, and the finally block
    // releases the lock even when the call throws.
    Monitor.Enter(target);
    try { // critical section
      unsafe {
        fixed(byte* pdata = recvdata) {
          Public.ibp41r _rcv;
          _rcv.c = pdata; _rcv.b = 2; _rcv.a = recvdata.Length;

          Public.ibp41c rcv;
          rcv.b = 1; rcv.c = &_rcv; rcv.a = 0;

          int secstatus = SspiNative.InitializeSecurityContext(credentials, null, target, attrrcv, 0, 16, null, 0, context, &rcv, ref attrrsp, ref expiry);
          if (secstatus < 0) {
            string msg = String.Format("Could not initialize security context ({0:X8}): {1}", secstatus, ibp41m.a());
            throw new SystemException(msg);
          }

          // Only this status together with a nonzero length yields bytes; any other non-negative
          // status returns null.
          if ((secstatus == 590610) && (_rcv.a != 0)) {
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
