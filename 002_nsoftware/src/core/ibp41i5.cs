/*
 * Configures a GatewayConfig whose request and reply fields use plain names rather than paths. a
 * is 53 and b holds the endpoint. c and d list the names, and e carries fixed extra pairs.
 */
using ibp41bb = nsoftware.core.GatewayConfig;
namespace nsoftware.core {
  internal class ibp41i5 : ibp41bb {
    public ibp41i5() 
        : base() {
      this.a = 53;
      this.b = "https://secure.paymentclearing.com/cgi-bin/rc/ord.cgi";
      this.c = new string[30] {"aba", "account", "NULL", "NULL", "NULL", "check_num", "NULL", "NULL", "NULL", "NULL", "NULL", "address", "city", "country", "email", "NULL", "first_name", "NULL", "last_name", "phone", "state", "zip", "NULL", "vendor_id", "NULL", "1_cost", "1_desc", "NULL", "NULL", ""};
      this.d = new string[10] {"NULL", "err", "authcode", "avs_response", "xid", "NULL", "cvv2_response", "NULL", "NULL", "NULL"};
      // The twenty entries read as ten name-value pairs, which matches f = 10.
      this.e = new string[20] {"home_page", "http://www.itransact.com", "ret_addr", "https://secure.itransact.com/cgi-bin/mas/nvpairs.cgi", "ret_mode", "post", "post_back_on_error", "1", "1_qty", "1", "lookup", "xid", "lookup", "authcode", "lookup", "avs_response", "lookup", "cvv2_response", "1_desc", "Total"};
      this.f = 10;
      this.g = new string[1];
      this.h = new string[1];
      // Only slot 0 is set, to "0".
      this.i = new string[4] {"0", null, null, null};
      this.j = null;
    }
  }
}
