/*
 * Fills the GatewayConfig slots for gateway 8, its index in GatewayConfigs.All, with request and
 * response names in the shared positional layout and a set of name/value pairs always sent to this
 * gateway.
 */
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>A helper class for Gateway. Do not use directly.</p></summary>
internal class PaymentClearingConfig : GatewayConfig {
	/// <summary>Creates a new instance of PaymentClearingConfig</summary>
	public PaymentClearingConfig() {
		ApiType = 8;
		Url = "https://secure.paymentclearing.com/cgi-bin/rc/ord.cgi";
		RequestFields = new string[] {"aba", "account", "NULL", "NULL", "NULL", 
			"check_num", "NULL", "NULL", "NULL", "NULL", 
			"NULL", "address", "city", "country", "email", 
			"NULL", "first_name", "NULL", "last_name", 
			"phone", "state", "zip", "NULL", "vendor_id", 
			"NULL", "1_cost", "1_desc", "NULL", "NULL", ""
		};
		ResponseFields = new string[] {"NULL", "err", "authcode", "avs_response", 
			"xid", "NULL", "cvv2_response", "NULL", "NULL", 
			"NULL"
		};
		FixedFields = new string[] {"home_page", "http://www.itransact.com", 
			"ret_addr", "https://secure.itransact.com/cgi-bin/mas/nvpairs.cgi", 
			"ret_mode", "post", "post_back_on_error", "1", 
			"1_qty", "1", "lookup", "xid", "lookup", "authcode", 
			"lookup", "avs_response", "lookup", "cvv2_response", 
			"1_desc", "Total"
		};
		// Twenty FixedFields strings make ten pairs; a name such as "lookup" may repeat, because
		// pairs are counted by position, not by name.
		FixedFieldCount = 10;
		Operations = new string[] {null};
		AccountTypes = new string[] {null};
		// Only "0" marks approval; the other three slots are null.
		ApprovedCodes = new string[] {"0", null, null, null};
		TestModeValues = null;
	}
}
}
