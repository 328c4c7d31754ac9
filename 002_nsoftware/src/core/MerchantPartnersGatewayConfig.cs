/*
 * Assigns fixed values to the tables inherited from ibp41kt, keeping the shared slot order in each
 * array.
 */
namespace nsoftware.core
{
    /// <summary>
    /// MerchantPartnersGatewayConfig is the configuration for Merchant Partners.
    /// </summary>
    /// <hidden/>
    internal class MerchantPartnersGatewayConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of MerchantPartnersGatewayConfig.
        /// </summary>
        public MerchantPartnersGatewayConfig()
        {
            a = 40;
            b = "https://trans.merchantpartners.com/cgi-bin/process.cgi";
            // Slot 10 names an IP address field where other configs put a customer ID, yet the
            // slot order is unchanged.
            c = new string[]{"expmon", "expyear", "ccnum", "cvv2", "ci_billaddr1", "ci_billcity", "ci_billcountry", "ci_email", "NULL", "NULL", "ci_ipaddress", "NULL", "ci_phone", "ci_billstate", "ci_billzip", "orderkeyid", "acctid", "subid", "amount", "ci_memo", "action", "NULL", "NULL", "NULL", "ccname", "NULL", "historykeyid", "NULL"};
            d = new string[]{"result", "Status", "authcode", "AuthNo", "historyid", "orderid", "NULL", "rcode", "NULL", "Reason"};
            e = new string[]{};
            f = 0;
            // Slots 0, 1 and 2 all name the same action, and slots 5 and 6 are "NULL".
            g = new string[]{"ns_quicksale_cc", "ns_quicksale_cc", "ns_quicksale_cc", "ns_credit", "ns_void", "NULL", "NULL"};
            h = new string[1];
            // Only the first of the four places has a value. The rest are null references, unlike
            // the "NULL" strings in the other arrays.
            i = new string[]{"1", null, null, null};
            j = null;
            k = null;
        }
    }

}
