namespace nsoftware.Sys.Internal.Private { 
using System;
using System.Runtime.InteropServices;
using nsoftware.Sys.Internal.Public;

internal partial class SspiHelper {

  // HTTPSPolicyCallbackData (SSL_EXTRA_CERT_CHAIN_POLICY_PARA)
  [StructLayout(LayoutKind.Sequential)]
  internal unsafe struct ibp41c {
    public int a;   // cbSize
    public uint b;  // dwAuthType
    public uint c;  // fdwChecks
    public char* d; // pwszServerName
  }

  // CERT_CHAIN_POLICY_PARA
  [StructLayout(LayoutKind.Sequential)]
  internal unsafe struct ibp41e {
    public int a;   // cbSize
    public int b;   // dwFlags
    public void* c; // pvExtraPolicyPara
  }

  // The CryptoAPI calls (CertVerifyCertificateChainPolicy).
  internal class ibp41d : CertificateApi.ibp41d {
  }

  /// <summary>
  /// Moves the data decrypted in place by DecryptMessage to the end of the plain text,
  /// followed by any extra (still encrypted) bytes.
  /// </summary>
  internal static unsafe void CopyDecryptedData(byte[] data, Public.ibp41r[] buffers, ref int plainLength, ref int bufferLength) {
    int extraLength = 0;
    fixed(byte* pdata = data) {
      for (int i = 0; i < buffers.Length; i++) {
        if ((buffers[i].b == 1) && (buffers[i].a > 0)) {
          Array.Copy(data, (int)(buffers[i].c - pdata), data, plainLength, buffers[i].a);
          plainLength += buffers[i].a;
        }
        else if ((buffers[i].b == 5) && (buffers[i].a > 0)) {
          extraLength = buffers[i].a;
        }
      }
    }
    if (extraLength > 0) {
      Array.Copy(data, bufferLength - extraLength, data, plainLength, extraLength);
    }
    bufferLength = plainLength + extraLength;
  }
}
}
