using System;

using System.ComponentModel;
using System.Text;
using nsoftware.core;

namespace nsoftware.IBizPay {
  class ThreedsecureExtraValues : LicenseProvider {
    public override System.ComponentModel.License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions) {
      int dlc = 0;
      ibp41i2 lr = null;

      if (null == context) {
        return null;
      }
      if (context.UsageMode == LicenseUsageMode.Runtime) {
          String rtkey = context.GetSavedLicenseKey(type, null);
          if (rtkey != null) {
              lr = new ibp41i2(Encoding.Default.GetBytes(rtkey + '\0'));
              Threedsecure tmpObj = (Threedsecure) instance;
              tmpObj.RuntimeLicense = rtkey;
          }
          if (lr != null) {
              return lr;
          }
      }

      if (lr == null) {
        String key = null;
        try {
                key = ibp41dk.a(26, type, ref dlc);
        }catch (Exception) {}
        if (key != null) {
          context.SetSavedLicenseKey(type, key);
        }
      }
      return new ibp41i2(null);
    }
  }

  [System.Runtime.InteropServices.ComVisible(false)]
  public class AboutThreedsecureTypeEditor : ibp41eo {
    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value) {
      return a(26, context, provider, value);
    }
  }
}
