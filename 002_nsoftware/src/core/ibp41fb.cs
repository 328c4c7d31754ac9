using System.ComponentModel;

namespace nsoftware.core
{
  // Runtime licence context set while a component validates inside an ASP.NET request.
  internal class ibp41fb : LicenseContext
  {
  }

  internal class RuntimeLicenseContext : ibp41fb
  {
  }
}
