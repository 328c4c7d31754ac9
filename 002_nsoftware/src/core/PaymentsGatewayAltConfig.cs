/*
 * Assigns the same values as PaymentsGatewayConfig except a, which is 45 here rather than 44. b, f
 * and every array are identical, so a is the sole difference between the two.
 */
namespace nsoftware.core
{
    /// <summary>
    /// PaymentsGatewayAltConfig is a second configuration for Payments Gateway.
    /// </summary>
    /// <hidden/>
    internal class PaymentsGatewayAltConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of PaymentsGatewayAltConfig.
        /// </summary>
        public PaymentsGatewayAltConfig()
        {
            a = 45;
            b = "https://www.paymentsgateway.net/cgi-bin/postauth.pl";
            c = new string[]{"ecom_payment_card_expdate_month", "ecom_payment_card_expdate_year", "ecom_payment_card_number", "ecom_payment_card_verification", "ecom_billto_postal_street_line1", "ecom_billto_postal_city", "ecom_billto_postal_countrycode", "ecom_billto_online_email", "NULL", "ecom_billto_postal_name_first", "pg_consumer_id", "ecom_billto_postal_name_last", "ecom_billto_telecom_phone_number", "ecom_billto_postal_stateprov", "ecom_billto_postal_postalcode", "ecom_consumerorderid", "pg_merchant_id", "pg_password", "pg_total_amount", "NULL", "pg_transaction_type", "ecom_payment_card_type", "NULL", "NULL", "NULL", "pg_original_authorization_code", "pg_original_trace_number", "NULL"};
            d = new string[]{"pg_response_type", "pg_response_description", "pg_authorization_code", "pg_avs_result", "pg_trace_number", "ecom_consumerorderid", "NULL", "pg_response_code", "NULL", "NULL"};
            // e has two entries, so f below is 1, half its length.
            e = new string[]{"pg_avs_method", "11111"};
            f = 1;
            // Slots 0 to 5 are ascending numeric strings kept as text, and slot 6 is "NULL".
            g = new string[]{"10", "11", "12", "13", "14", "15", "NULL"};
            // There are eighteen entries: slots 1 to 6 hold brand codes, the last is the text
            // "(null)", and every other slot is "NULL".
            h = new string[]{"NULL", "VISA", "MAST", "AMER", "DISC", "DINE", "JCB", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "(null)"};
            // One value fills the first of four places, and the other three are null.
            i = new string[]{"A", null, null, null};
            j = null;
            k = null;
        }
    }

}
