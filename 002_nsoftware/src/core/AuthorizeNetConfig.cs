/*
 * Fills the GatewayConfig slots for the gateway at index 1 of GatewayConfigs.All, so ApiType
 * matches that index. The request names keep the shared 30-slot order, with "NULL" where this
 * gateway has no name.
 */
using System.Security.Cryptography;
using System.Web;


namespace nsoftware.core {
/// <summary><p>A helper class for Gateway. Do not use directly.</p></summary>
internal class AuthorizeNetConfig : GatewayConfig {
	/// <summary>Creates a new instance of AuthorizeNetConfig</summary>
	public AuthorizeNetConfig() {
		ApiType = 1;
		Url = "https://secure.authorize.net/gateway/transact.dll";
		RequestFields = new string[] {"x_Bank_ABA_Code", "x_Bank_Acct_Num", "x_Bank_Acct_Type", "x_Bank_Name", "x_Bank_Acct_Name", "NULL",
			"x_Drivers_License_Num", "x_Drivers_License_State", "x_Drivers_License_DOB", "x_Customer_Tax_ID", 
			"x_Customer_Tax_ID", "x_Address", "x_City", "x_Country", "x_Email", "x_Fax", "x_First_Name", "x_Cust_ID",
			"x_Last_Name", "x_Phone", "x_State", "x_Zip", "x_Invoice_Num", "x_Login", "x_Password", "x_Amount",
			"x_Description", "x_Type", "x_Trans_ID", "x_test_request"
		};
		// Holds reply positions rather than field names, which ResponseFields allows; "-1" fills
		// the slots where the other configs put "NULL".
		ResponseFields = new string[] {"0", "3", "4", "5", "6", "7", "38", "2", "-1", "-1"};
		FixedFields = new string[] {"x_Version", "3.1", "x_ADC_Delim_Data", "TRUE", "x_ADC_Delim_Character", ",", 
			"x_ADC_Relay_Response", "FALSE", "x_ADC_URL", "FALSE", "x_Email_Customer", 
			"FALSE", "x_Method", "ECHECK", "x_Encap_Char", "\""};
		// Sixteen FixedFields strings make eight name/value pairs, so change this count together
		// with the array when adding or removing a pair.
		FixedFieldCount = 8;
		Operations = new string[] {"AUTH_CAPTURE", "CREDIT"};
		AccountTypes = new string[] {"CHECKING", "SAVINGS"};
		ApprovedCodes = new string[] {"1", null, null, null};
		TestModeValues = new string[] {"FALSE", "TRUE"};
	}
}
}
