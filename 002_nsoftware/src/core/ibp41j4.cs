/*
 * Configures a GatewayConfig with a set to 55 and an endpoint in b. c holds request names, and d
 * holds slash paths to reply fields, each under /CheckStatus.
 */
using ibp41bb = nsoftware.core.GatewayConfig;
namespace nsoftware.core {
  internal class ibp41j4 : ibp41bb {
    public ibp41j4() 
        : base() {
      this.a = 55;
      this.b = "https://webservices.primerchants.com/CheckVerifyWS/CheckVerifyWS.asmx";
      this.c = new string[30] {"TransRoute", "BankAccountNo", "BankAccountType", "NULL", "Name", "CheckNo", "DriveLicenseNo", "DriveLicenseState", "NULL", "NULL", "NULL", "Address", "City", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "PhoneNumber", "State", "ZipCode", "RefID", "MerchantID", "RegKey", "Amount", "DESCRIPTION", "NULL", "NULL", "NULL"};
      this.d = new string[10] {"/CheckStatus/Success", "/CheckStatus/Status", "/CheckStatus/AuthCode", "NULL", "/CheckStatus/TransID", "/CheckStatus/RefID", "NULL", "NULL", "NULL", "/CheckStatus/Message"};
      // This is one name-value pair, which matches f = 1. The same pairing holds where twenty
      // entries go with f = 10.
      this.e = new string[2] {"CheckType", "Personal"};
      this.f = 1;
      this.g = new string[1];
      // h has two entries here, where most configs leave it with a single null slot.
      this.h = new string[2] {"Checking", "Saving"};
      this.i = new string[4] {"1", null, null, null};
      this.j = null;
    }
  }
}
