using System;

namespace nsoftware.core
{
  // Node id of this machine, sent with the About page request.
  internal static class ibp41f1
  {
    public static string a()
    {
      return Environment.MachineName;
    }
  }
}
