using System.Security.Cryptography;
using nsoftware.IBizPay;
using nsoftware.core;
using nsoftware.core.j2cs;
namespace nsoftware.core
{
internal class TlsUtil
{
  internal static byte[] Concat(byte[] first, byte[] second)
  {
    byte[] result = new byte[first.Length + second.Length];
    ibp41o.a(first, 0, result, 0, first.Length);
    ibp41o.a(second, 0, result, first.Length, second.Length);
    return result;
  }
  
  internal static byte[] Concat(byte[] first, byte[] second, byte[] third)
  {
    byte[] result = new byte[first.Length + second.Length + third.Length];
    ibp41o.a(first, 0, result, 0, first.Length);
    ibp41o.a(second, 0, result, first.Length, second.Length);
    ibp41o.a(third, 0, result, first.Length + second.Length, third.Length);
    return result;
  }
  
  internal static string GetAlertName(int alert)
  {
    int value = alert;
    switch (value)
    {
  
      case 0:
        return "CLOSE_NOTIFY";
  
      case 10:
        return "UNEXPECTED_MESSAGE";
  
      case 20:
        return "BAD_RECORD_MAC";
  
      case 21:
        return "DECRYPTION_FAILED";
  
      case 22:
        return "RECORD_OVERFLOW";
  
      case 30:
        return "DECOMPRESSION_FAILURE";
  
      case 40:
        return "HANDSHAKE_FAILURE";
  
      case 41:
        return "NO_CERTIFICATE_RESERVED";
  
      case 42:
        return "BAD_CERTIFICATE";
  
      case 43:
        return "UNSUPPORTED_CERTIFICATE";
  
      case 44:
        return "CERTIFICATE_REVOKED";
  
      case 45:
        return "CERTIFICATE_EXPIRED";
  
      case 46:
        return "CERTIFICATE_UNKNOWN";
  
      case 47:
        return "ILLEGAL_PARAMETER";
  
      case 48:
        return "UNKNOWN_CA";
  
      case 49:
        return "ACCESS_DENIED";
  
      case 50:
        return "DECODE_ERROR";
  
      case 51:
        return "DECRYPT_ERROR";
  
      case 60:
        return "EXPORT_RESTRICTION_RESERVED";
  
      case 70:
        return "PROTOCOL_VERSION";
  
      case 71:
        return "INSUFFICIENT_SECURITY";
  
      case 80:
        return "INTERNAL_ERROR";
  
      case 90:
        return "USER_CANCELED";
  
      case 100:
        return "NO_RENEGOTIATION";
      
      default:
        return "UNKOWN_ALERT";
    }
  }
  
  internal static bool IsKnownContentType(byte contentType)
  {
    if (contentType >= 20 && contentType <= 23)
      return true;
    return false;
  }
  public static string MasterSecretLabel = "master secret";
  public static string ClientFinishedLabel = "client finished";
  public static string ServerFinishedLabel = "server finished";
  public static string KeyExpansionLabel = "key expansion";
  public static string ClientWriteKeyLabel = "client write key";
  public static string ServerWriteKeyLabel = "server write key";
  public static string IvBlockLabel = "IV block";
  public static string ClientSender = "CLNT";
  public static string ServerSender = "SRVR";
  public static uint NoError = 0U;
  public static uint CertExpired = 2148204801U;
  public static uint CertUntrustedRoot = 2148204809U;
  // Names the TLS engine uses.
  internal static byte[] a(byte[] first, byte[] second) { return Concat(first, second); }
  internal static byte[] a(byte[] first, byte[] second, byte[] third) { return Concat(first, second, third); }
  internal static string a(int alert) { return GetAlertName(alert); }
  internal static bool a(byte contentType) { return IsKnownContentType(contentType); }
  public static string aan { get { return MasterSecretLabel; } }
  public static string d { get { return KeyExpansionLabel; } }
  public static string e { get { return ClientWriteKeyLabel; } }
  public static string f { get { return ServerWriteKeyLabel; } }
  public static string g { get { return IvBlockLabel; } }
  public static uint j { get { return NoError; } }
  public static uint k { get { return CertExpired; } }
  public static uint l { get { return CertUntrustedRoot; } }
}
}
