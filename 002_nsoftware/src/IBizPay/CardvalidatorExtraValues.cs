/*
 * Supplies Cardvalidator licenses. A saved runtime key is reused and copied into the instance.
 * Otherwise a derived key is saved for later.
 */
using System;

using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using System.Data;
using System.Web;
using nsoftware.core;

namespace nsoftware.IBizPay {
  class CardvalidatorExtraValues : LicenseProvider {
    /// <summary>
    /// Null context returns null. Every other path returns an ibp41i2 instance.
    /// </summary>
    public override System.ComponentModel.License GetLicense(LicenseContext context, Type type, object instance, bool allowExceptions) {
      int dlc = 0;
      ibp41i2 lr = null;
      
      if (null == context) {
        return null;
      }
      if (context.UsageMode == LicenseUsageMode.Runtime) {
          String rtkey = context.GetSavedLicenseKey(type, null);
          if (rtkey != null) {
              // The bytes are the key in Encoding.Default plus one NUL, so "AB" becomes three
              // bytes. The cast assumes the instance is a Cardvalidator.
              lr = new ibp41i2(Encoding.Default.GetBytes(rtkey + '\0'));
              Cardvalidator tmpObj = (Cardvalidator) instance;
              tmpObj.RuntimeLicense = rtkey;
          }
          if (lr != null) {
              return lr;
          }
      }
      
      if (lr == null) {
        String key = null;
        try {
                // Key derivation errors are swallowed, and only a non-null key is saved.
                key = ibp41dk.a(71, type, ref dlc);
        }catch (Exception) {}
        if (key != null) {
          context.SetSavedLicenseKey(type, key);
        }
      }
      return new ibp41i2(null);
    }
  }
  
  [System.Runtime.InteropServices.ComVisible(false)]
  public class AboutCardvalidatorTypeEditor : ibp41eo {
    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value) {
      return a(71, context, provider, value);
    }
  }
}
