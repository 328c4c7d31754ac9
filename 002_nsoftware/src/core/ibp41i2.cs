using System;
using System.ComponentModel;
using System.Text;

namespace nsoftware.core
{
  // Licence object handed to the LicenseManager; holds the runtime key bytes (null when none was saved).
  internal class ibp41i2 : License
  {
    private byte[] key;

    public ibp41i2(byte[] key)
    {
      this.key = key;
    }

    public override string LicenseKey
    {
      get { return key == null ? null : Encoding.Default.GetString(key).TrimEnd('\0'); }
    }

    public override void Dispose()
    {
      if (key != null) Array.Clear(key, 0, key.Length);
      key = null;
    }
  }

  internal class CoreLicense : ibp41i2
  {
    public CoreLicense(byte[] key) : base(key) { }
  }
}
