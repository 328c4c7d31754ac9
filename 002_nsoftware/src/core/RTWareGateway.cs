/*
 * Assigns fixed values to the inherited fields. Except for a and b, its tables repeat those of
 * three other gateway classes in this namespace.
 */
namespace nsoftware.core
{
	internal class RTWareGateway : ibp41kt
	{
		public RTWareGateway()
		{
			a = 17;
			b = "https://secure.rtware.net/gateway/transact.dll";

			c = new string[] { "x_exp_date", "NULL", "x_card_num", "x_card_code", "x_address", "x_city", "x_country", "x_email", "x_fax", "x_first_name", "x_cust_id", "x_last_name", "x_phone", "x_state", "x_zip", "x_invoice_num", "x_login", "x_tran_key", "x_amount", "x_description", "x_type", "NULL", "NULL", "NULL", "NULL", "x_auth_code", "x_trans_id", "x_test_request" };

			// The ten entries of d are numeric strings, and slots 8 and 9 both hold "-1".
			d = new string[] { "0", "3", "4", "5", "6", "7", "38", "2", "-1", "-1" };

			e = new string[] { "x_Version", "3.1", "x_delim_data", "TRUE", "x_delim_char", "|", "x_relay_response", "FALSE", "x_Email_Customer", "FALSE", "x_Method", "cc", "x_Encap_Char", "\"" };

			// f is 7, one for each name/value pair in e's 14 strings.
			f = 7;

			g = new string[] { "AUTH_CAPTURE", "AUTH_ONLY", "PRIOR_AUTH_CAPTURE", "CREDIT", "VOID", "CAPTURE_ONLY", "NULL" };

			h = new string[1];

			i = new string[] { "1", null, null, null };

			j = null;

			k = new string[] { "FALSE", "TRUE" };

		}
	}
}
