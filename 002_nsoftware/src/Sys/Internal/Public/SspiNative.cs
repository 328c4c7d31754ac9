/*
 * Routes each security call to one of three native libraries depending on the running platform.
 * WinCE uses secur32.dll, Win32Windows uses schannel.dll, and every other platform uses
 * security.dll, except that AcceptSecurityContext uses schannel.dll on both non-CE paths. Every
 * wrapper mirrors the native signature exactly, so SspiClient and SspiHelper pass descriptors,
 * pointers and ibp41a objects straight through. Unlike Win32Native, no platform is rejected:
 * anything that is not WinCE or Win32Windows, including Win32NT, falls through to the last import.
 */
namespace nsoftware.Sys.Internal.Public { 
using System;
using System.Runtime.InteropServices;

internal class SspiNative : ibp41e {
  /// <summary>
  /// The three imports of each function differ only in DLL and managed name. P/Invoke loads a DLL
  /// when its import is first called, so a library missing on the current platform causes no error
  /// unless its branch is taken.
  /// </summary>
  [DllImport("secur32.dll", EntryPoint="AcceptSecurityContext")]
  private static extern unsafe int AcceptSecurityContextCe(ibp41a credential, ibp41a context, ibp41c* input, uint contextReq, uint targetDataRep, ibp41a newContext, ibp41c* output, ref uint contextAttr, ref ulong expiry);
  [DllImport("schannel.dll", EntryPoint="AcceptSecurityContext")]
  private static extern unsafe int AcceptSecurityContextWin9x(ibp41a credential, ibp41a context, ibp41c* input, uint contextReq, uint targetDataRep, ibp41a newContext, ibp41c* output, ref uint contextAttr, ref ulong expiry);
  /// <summary>
  /// This is the import used on Win32NT and on any platform that falls through, and it names
  /// schannel.dll rather than security.dll like the other fallback imports.
  /// </summary>
  [DllImport("schannel.dll", EntryPoint="AcceptSecurityContext")]
  private static extern unsafe int AcceptSecurityContextNt(ibp41a credential, ibp41a context, ibp41c* input, uint contextReq, uint targetDataRep, ibp41a newContext, ibp41c* output, ref uint contextAttr, ref ulong expiry);

  /// <summary>
  /// The WinCE import fixes strings as Unicode, while the other two use CharSet.Auto, which lets
  /// the marshaller pick the A or W export and string encoding for the platform.
  /// </summary>
  [DllImport("secur32.dll", EntryPoint="AcquireCredentialsHandle", CharSet=CharSet.Unicode)]
  private static extern unsafe int AcquireCredentialsHandleCe(string principal, string package, int credentialUse, void* logonId, void* authData, uint getKeyFn, uint getKeyArgument, ibp41a credential, void* expiry);
  [DllImport("schannel.dll", EntryPoint="AcquireCredentialsHandle", CharSet=CharSet.Auto)]
  private static extern unsafe int AcquireCredentialsHandleWin9x(string principal, string package, int credentialUse, void* logonId, void* authData, uint getKeyFn, uint getKeyArgument, ibp41a credential, void* expiry);
  [DllImport("security.dll", EntryPoint="AcquireCredentialsHandle", CharSet=CharSet.Auto)]
  private static extern unsafe int AcquireCredentialsHandleNt(string principal, string package, int credentialUse, void* logonId, void* authData, uint getKeyFn, uint getKeyArgument, ibp41a credential, void* expiry);

  [DllImport("secur32.dll", EntryPoint="FreeCredentialsHandle")]
  private static extern int FreeCredentialsHandleCe(ibp41a credential);
  [DllImport("schannel.dll", EntryPoint="FreeCredentialsHandle")]
  private static extern int FreeCredentialsHandleWin9x(ibp41a credential);
  [DllImport("security.dll", EntryPoint="FreeCredentialsHandle")]
  private static extern int FreeCredentialsHandleNt(ibp41a credential);

  /// <summary>
  /// The FreeContextBuffer wrapper below uses the same platform switch as the other wrappers, so a
  /// buffer is released through the same library the other calls used.
  /// </summary>
  [DllImport("security.dll", EntryPoint="FreeContextBuffer")]
  private static extern unsafe int FreeContextBufferNt(void* buffer);
  [DllImport("secur32.dll", EntryPoint="FreeContextBuffer")] 
  private static extern unsafe int FreeContextBufferCe(void* buffer);
  [DllImport("schannel.dll", EntryPoint="FreeContextBuffer")]
  private static extern unsafe int FreeContextBufferWin9x(void* buffer);
  
  [DllImport("secur32.dll", EntryPoint="InitializeSecurityContext", CharSet=CharSet.Auto)]
  private static extern unsafe int InitializeSecurityContextCe(ibp41a credential, ibp41a context, string targetName, uint contextReq, uint reserved1, uint targetDataRep, ibp41c* input, uint reserved2, ibp41a newContext, ibp41c* output, ref uint contextAttr, ref ulong expiry);
  [DllImport("schannel.dll", EntryPoint="InitializeSecurityContext", CharSet=CharSet.Auto)]
  private static extern unsafe int InitializeSecurityContextWin9x(ibp41a credential, ibp41a context, string targetName, uint contextReq, uint reserved1, uint targetDataRep, ibp41c* input, uint reserved2, ibp41a newContext, ibp41c* output, ref uint contextAttr, ref ulong expiry);
  [DllImport("security.dll", EntryPoint="InitializeSecurityContext", CharSet=CharSet.Auto)]
  private static extern unsafe int InitializeSecurityContextNt(ibp41a credential, ibp41a context, string targetName, uint contextReq, uint reserved1, uint targetDataRep, ibp41c* input, uint reserved2, ibp41a newContext, ibp41c* output, ref uint contextAttr, ref ulong expiry);

  [DllImport("security.dll", EntryPoint="QueryContextAttributes")]
  private static extern unsafe int QueryContextAttributesNt(ibp41a context, uint attribute, void* buffer);
  [DllImport("secur32.dll", EntryPoint="QueryContextAttributes")]
  private static extern unsafe int QueryContextAttributesCe(ibp41a context, uint attribute, void* buffer);
  [DllImport("schannel.dll", EntryPoint="QueryContextAttributes")]
  private static extern unsafe int QueryContextAttributesWin9x(ibp41a context, uint attribute, void* buffer);

  [DllImport("security.dll", EntryPoint="DeleteSecurityContext")]
  private static extern int DeleteSecurityContextNt(ibp41a context);
  [DllImport("secur32.dll", EntryPoint="DeleteSecurityContext")]
  private static extern int DeleteSecurityContextCe(ibp41a context);
  [DllImport("schannel.dll", EntryPoint="DeleteSecurityContext")]
  private static extern int DeleteSecurityContextWin9x(ibp41a context);

  // Internal methods

  internal static unsafe int AcceptSecurityContext(ibp41a credential, ibp41a context, ibp41c* input, uint contextReq, uint targetDataRep, ibp41a newContext, ibp41c* output, ref uint contextAttr, ref ulong expiry) {
    // WinCE and Win32Windows are matched explicitly; every other value reaches the fallback after
    // the switch.
    switch (Environment.OSVersion.Platform) {
      case PlatformID.WinCE: return AcceptSecurityContextCe(credential, context, input, contextReq, targetDataRep, newContext, output, ref contextAttr, ref expiry);
      case PlatformID.Win32Windows: return AcceptSecurityContextWin9x(credential, context, input, contextReq, targetDataRep, newContext, output, ref contextAttr, ref expiry);
    }
    return AcceptSecurityContextNt(credential, context, input, contextReq, targetDataRep, newContext, output, ref contextAttr, ref expiry);
  }

  /// <summary>
  /// credentialUse, the key callback values and the expiry pointer are passed through untouched;
  /// SspiClient passes 2 with null logon and auth data.
  /// </summary>
  internal static unsafe int AcquireCredentialsHandle(string principal, string package, int credentialUse, void* logonId, void* authData, uint getKeyFn, uint getKeyArgument, ibp41a credential, void* expiry) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.WinCE: return AcquireCredentialsHandleCe(principal, package, credentialUse, logonId, authData, getKeyFn, getKeyArgument, credential, expiry);
      case PlatformID.Win32Windows: return AcquireCredentialsHandleWin9x(principal, package, credentialUse, logonId, authData, getKeyFn, getKeyArgument, credential, expiry);
    }
    return AcquireCredentialsHandleNt(principal, package, credentialUse, logonId, authData, getKeyFn, getKeyArgument, credential, expiry);
  }

  /// <summary>
  /// Frees a credentials object with FreeCredentialsHandle from the platform's library;
  /// SspiClient.ResetHandles and ReleaseHandles call it before dropping or replacing their
  /// references.
  /// </summary>
  public static int h(ibp41a credential) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.WinCE: return FreeCredentialsHandleCe(credential);
      case PlatformID.Win32Windows: return FreeCredentialsHandleWin9x(credential);
    }
    return FreeCredentialsHandleNt(credential);
  }
  /// <summary>
  /// Takes a raw pointer, which is what SspiHelper.FreeBuffer passes from an output buffer.
  /// </summary>
  internal static unsafe int FreeContextBuffer(void* buffer) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.WinCE: return FreeContextBufferCe(buffer);
      case PlatformID.Win32Windows: return FreeContextBufferWin9x(buffer);
    }
    return FreeContextBufferNt(buffer);
  }

  /// <summary>
  /// SspiHelper and SspiClient pass 0 for both reserved values and 16 for targetDataRep.
  /// </summary>
  internal static unsafe int InitializeSecurityContext(ibp41a credential, ibp41a context, string targetName, uint contextReq, uint reserved1, uint targetDataRep, ibp41c* input, uint reserved2, ibp41a newContext, ibp41c* output, ref uint contextAttr, ref ulong expiry) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.WinCE: return InitializeSecurityContextCe(credential, context, targetName, contextReq, reserved1, targetDataRep, input, reserved2, newContext, output, ref contextAttr, ref expiry);
      case PlatformID.Win32Windows: return InitializeSecurityContextWin9x(credential, context, targetName, contextReq, reserved1, targetDataRep, input, reserved2, newContext, output, ref contextAttr, ref expiry);
    }
    return InitializeSecurityContextNt(credential, context, targetName, contextReq, reserved1, targetDataRep, input, reserved2, newContext, output, ref contextAttr, ref expiry);
  }

  /// <summary>
  /// buffer must point at memory large enough for the requested attribute; SspiHelper passes a
  /// pinned struct or a pointer variable for codes 90, 4 and 83.
  /// </summary>
  internal static unsafe int QueryContextAttributes(ibp41a context, uint attribute, void* buffer) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.WinCE: return QueryContextAttributesCe(context, attribute, buffer);
      case PlatformID.Win32Windows: return QueryContextAttributesWin9x(context, attribute, buffer);
    }
    return QueryContextAttributesNt(context, attribute, buffer);
  }
  /// <summary>
  /// Returns the native status; SspiClient ignores it and replaces or nulls its reference
  /// regardless.
  /// </summary>
  internal static int DeleteSecurityContext(ibp41a context) {
    switch (Environment.OSVersion.Platform) {
      case PlatformID.WinCE: return DeleteSecurityContextCe(context);
      case PlatformID.Win32Windows: return DeleteSecurityContextWin9x(context);
    }
    return DeleteSecurityContextNt(context);
  }
}
}
