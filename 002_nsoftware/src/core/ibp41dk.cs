using System;
using System.ComponentModel;

namespace nsoftware.core
{
  // Runtime-licence check shared by the components. The key validation is not part of
  // these sources, so no key is accepted: every component method that calls a(int, Type, string)
  // before its own work is refused, and no development licence is found at design time.
  internal static class ibp41dk
  {
    // Runtime key derived from the development licence of the product; none is installed.
    public static string a(int product, Type type, ref int error)
    {
      return null;
    }

    // Checks the runtime key before a component method runs; refuses it.
    public static void a(int product, Type type, string runtimeKey)
    {
      throw new LicenseException(type, null, "No valid runtime license found for " + (type == null ? "this component" : type.Name) + ".");
    }

    // Serial number of the development licence for the About box; none is installed.
    public static string a(int product, Type type, ref int codeIndex, ref string serial, bool flag)
    {
      return null;
    }
  }

  internal static class LicenseHelper
  {
    public static string GetRuntimeKey(int product, Type type, ref int error)
    {
      return ibp41dk.a(product, type, ref error);
    }

    public static void CheckRuntimeKey(int product, Type type, string runtimeKey)
    {
      ibp41dk.a(product, type, runtimeKey);
    }
  }
}
