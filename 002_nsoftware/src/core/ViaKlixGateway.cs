/*
 * Assigns this gateway's constants to the inherited fields. Only three of g's seven slots carry a
 * value, and the rest hold "NULL".
 */
namespace nsoftware.core
{
	internal class ViaKlixGateway : ibp41kt
	{
		public ViaKlixGateway()
		{
			a = 12;
			b = "https://www.viaklix.com/process.asp";

			c = new string[] { "ssl_exp_date", "NULL", "ssl_card_number", "ssl_cvv2cvc2", "ssl_address", "ssl_city", "ssl_country", "ssl_email", "NULL", "ssl_first_name", "ssl_customer_code", "ssl_last_name", "ssl_phone", "ssl_state", "ssl_zip", "ssl_invoice_number", "ssl_merchant_id", "ssl_pin", "ssl_amount", "ssl_description", "ssl_transaction_type", "NULL", "NULL", "ssl_cvv2", "NULL", "ssl_approval_code", "NULL", "ssl_test_mode" };

			d = new string[] { "ssl_result", "ssl_result_message", "ssl_approval_code", "ssl_avs_response", "ssl_txn_id", "ssl_invoice_number", "ssl_cvv2_response", "NULL", "NULL", "NULL" };

			e = new string[] { "ssl_show_form", "FALSE", "ssl_result_format", "ASCII" };

			// e has two name/value pairs, so f is 2.
			f = 2;

			g = new string[] { "SALE", "NULL", "NULL", "CREDIT", "NULL", "FORCE", "NULL" };

			h = new string[1];

			i = new string[] { "0", null, null, null };

			// j has four entries and k has two, the same sizes used wherever the other gateways
			// set them.
			j = new string[] { "", "present", "illegible", "not present" };

			k = new string[] { "FALSE", "TRUE" };

		}
	}
}
