/*
 * Fills the GatewayConfig slots for gateway 9, its index in GatewayConfigs.All, mapping each of
 * the 30 request and 10 response positions to this gateway's parameter names or "NULL".
 */
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>A helper class for Gateway. Do not use directly.</p></summary>
internal class NetBillingConfig : GatewayConfig {
	/// <summary>Creates a new instance of NetBillingConfig</summary>
	public NetBillingConfig() {
		ApiType = 9;
		Url = "https://secure.netbilling.com:1402/gw/sas/direct3.1";
		RequestFields = new string[] {"NULL", "account_number", "NULL", "NULL", "NULL", 
			"NULL", "bill_photo_id_no", "bill_photo_id_state", "bill_birth_date", 
			"NULL", "bill_tax_id_no", "bill_street", "bill_city", "bill_country", 
			"cust_email", "NULL", "bill_name1", "cust_ip", "bill_name2", 
			"cust_phone", "bill_state", "bill_zip", "purch_order", 
			"account_id", "assent_key", "amount", "description", "tran_type", 
			"orig_id", "NULL"
		};
		ResponseFields = new string[] {"status_code", "auth_msg", "auth_code", "avs_code", "trans_id", 
			"NULL", "cvv2_code", "reason_code2", "NULL", "NULL"
		};
		FixedFields = new string[] {"pay_type", "K"};
		// One pair, made from the two FixedFields strings.
		FixedFieldCount = 1;
		Operations = new string[] {"S", "R"};
		AccountTypes = new string[] {null};
		// Three status values count as approved; the fourth slot is null padding.
		ApprovedCodes = new string[] {"1", "I", "T", null};
		// No test-mode values are defined for this gateway.
		TestModeValues = null;
	}
}
}
