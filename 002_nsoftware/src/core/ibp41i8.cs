/*
 * Configures a GatewayConfig with a set to 50 and an endpoint in b. c holds request field names,
 * and d holds numeric strings instead of reply names or paths.
 */
using ibp41bb = nsoftware.core.GatewayConfig;
namespace nsoftware.core {
  internal class ibp41i8 : ibp41bb {
    public ibp41i8() 
        : base() {
      this.a = 50;
      this.b = "https://epaysecure.transfirst.com/eLink/checkPD.asp";
      this.c = new string[30] {"RoutingNumber", "AccountNumber", "NULL", "NULL", "CustomerName", "CheckNumber", "DriversLicenseNum", "DriversLicenseState", "BirthDate", "SocSecNum", "NULL", "CustomerAddress", "CustomerCity", "NULL", "CustomerEmail", "NULL", "NULL", "CustomerNumber", "NULL", "CustomerPhone", "CustomerState", "CustomerZip", "OrderNumber", "ePayAccountNum", "Password", "DollarAmount", "Misc1", "NULL", "NULL", "TestMode"};
      // "-1" stands in the slots where the other configs' d arrays hold "NULL".
      this.d = new string[10] {"1", "3", "-1", "-1", "2", "-1", "-1", "0", "23", "4"};
      this.e = new string[0] {};
      this.f = 0;
      this.g = new string[2] {"", ""};
      this.h = new string[2] {"", ""};
      // Three casings of one word fill the first slots, and slot 3 stays null.
      this.i = new string[4] {"Accepted", "ACCEPTED", "accepted", null};
      this.j = new string[2] {"", "Y"};
    }
  }
}
