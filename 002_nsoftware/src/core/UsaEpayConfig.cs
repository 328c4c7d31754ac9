/*
 * Fills the GatewayConfig slots for gateway 13, its index in GatewayConfigs.All, naming this
 * gateway's request and response fields in the shared 30-slot and 10-slot order, with no fixed
 * pairs.
 */
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>A helper class for Gateway. Do not use directly.</p></summary>
internal class UsaEpayConfig : GatewayConfig {
	/// <summary>Creates a new instance of UsaEpayConfig</summary>
	public UsaEpayConfig() {
		ApiType = 13;
		Url = "https://www.usaepay.com/gate.php";
		RequestFields = new string[] {"UMrouting", "UMaccount", "NULL", "NULL", "UMname", 
			"NULL", "UMdlnum", "UMdlstate", "NULL", "UMssn", 
			"NULL", "UMstreet", "UMbillcity", "UMbillcountry", "UMcustemail", 
			"UMfax", "UMname", "UMcustid", "NULL", "UMbillphone", 
			"UMbillstate", "UMzip", "UMinvoice", "UMkey", "NULL", "UMamount", 
			"UMdescription", "UMcommand", "UMrefNum", "UMtestmode"
		};
		ResponseFields = new string[] {"UMstatus", "UMerror", "UMauthCode", "UMavsResultCode", 
			"UMrefNum", "NULL", "UMcvv2ResultCode", "NULL", "UMerrorcode", 
			"UMerror"
		};
		FixedFields = new string[] {};
		FixedFieldCount = 0;
		// Positions 0 and 1 line up with the other configs' Operations, such as AUTH_CAPTURE and
		// CREDIT.
		Operations = new string[] {"check", "checkcredit"};
		AccountTypes = new string[] {null};
		// Only the status "Approved" marks approval; the other three slots are null.
		ApprovedCodes = new string[] {"Approved", null, null, null};
		TestModeValues = new string[] {"", "1"};
	}
}
}
