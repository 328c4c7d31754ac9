/*
 * Assigns fixed constants to the fields inherited from ibp41kt and computes nothing. Its arrays
 * keep the lengths shared by every gateway class here, 28 entries in c, 10 in d, 7 in g and 4 in
 * i, with the literal "NULL" filling slots left without a name.
 */
namespace nsoftware.core
{
	internal class BaMartGateway : ibp41kt
	{
		public BaMartGateway()
		{
			a = 19;
			b = "https://cart.bamart.com/payment.mart";

			c = new string[] { "ecom_payment_card_expdate_month", "ecom_payment_card_expdate_year", "ecom_payment_card_number", "ecom_payment_card_verification", "ecom_billto_postal_street_line1", "ecom_billto_postal_city", "ecom_billto_postal_countrycode", "ecom_billto_online_email", "NULL", "ecom_billto_postal_name_first", "ioc_merchant_shopper_id", "ecom_billto_postal_name_last", "ecom_billto_telecom_phone_number", "ecom_billto_postal_stateprov", "ecom_billto_postal_postalcode", "ioc_merchant_order_id", "ioc_merchant_id", "NULL", "ioc_order_total_amount", "ioc_order_description", "ioc_auto_settle_flag", "NULL", "NULL", "ioc_cvv_indicator", "ecom_payment_card_name", "NULL", "NULL", "NULL" };

			d = new string[] { "IOC_response_code", "IOC_reject_description", "IOC_authorization_code", "IOC_avs_result", "IOC_order_id", "IOC_merchant_order_id", "Ecom_payment_card_verification_rc", "NULL", "NULL", "IOC_reject_description" };

			e = new string[] { };

			// With e empty, f is 0, which matches the pattern across these gateways that f is half
			// of e's length.
			f = 0;

			g = new string[] { "Y", "N", "NULL", "NULL", "NULL", "NULL", "NULL" };

			h = new string[1];

			i = new string[] { "0", null, null, null };

			j = new string[] { "", "1", "2", "9" };

			k = null;

		}
	}
}
