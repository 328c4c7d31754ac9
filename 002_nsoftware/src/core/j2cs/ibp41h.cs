namespace nsoftware.core.j2cs
{
  // Byte array <-> string, one char per byte (ISO-8859-1), for the components' string views of binary values.
  internal class ibp41h
  {
    public static string a(byte[] data)
    {
      return data == null ? null : nsoftware.core.TextUtil.GetString(data, nsoftware.core.TextUtil.Latin1);
    }

    public static byte[] a(string text)
    {
      return text == null ? null : nsoftware.core.TextUtil.Latin1Bytes(text);
    }
  }

  internal static class StringHelper
  {
    public static string FromBytes(byte[] data)
    {
      return ibp41h.a(data);
    }
  }

  internal static class ByteText
  {
    public static string Decode(byte[] data)
    {
      return ibp41h.a(data);
    }
  }
}
