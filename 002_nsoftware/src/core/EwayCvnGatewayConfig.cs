/*
 * Assigns fixed values to the inherited tables from the constructor, using the same slot layout as
 * the other configs.
 */
namespace nsoftware.core
{
    /// <summary>
    /// EwayCvnGatewayConfig is the configuration for Eway (CVN).
    /// </summary>
    /// <hidden/>
    internal class EwayCvnGatewayConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of EwayCvnGatewayConfig.
        /// </summary>
        public EwayCvnGatewayConfig()
        {
            a = 47;
            b = "https://www.eway.com.au/gateway_cvn/xmlpayment.asp";
            c = new string[]{"ewayCardExpiryMonth", "ewayCardExpiryYear", "ewayCardNumber", "ewayCVN", "ewayCustomerAddress", "NULL", "NULL", "ewayCustomerEmail", "NULL", "ewayCustomerFirstName", "NULL", "ewayCustomerLastName", "NULL", "NULL", "ewayCustomerPostcode", "ewayCustomerInvoiceRef", "ewayCustomerID", "NULL", "ewayTotalAmount", "ewayCustomerInvoiceDescription", "NULL", "NULL", "ewayTrxnNumber", "NULL", "ewayCardHoldersName", "NULL", "NULL", "NULL"};
            // The entries are XPaths rooted at the response element, and unused slots hold "NULL".
            d = new string[]{"/ewayResponse/ewayTrxnStatus", "/ewayResponse/ewayTrxnError", "/ewayResponse/ewayAuthCode", "NULL", "/ewayResponse/ewayTrxnReference", "NULL", "NULL", "NULL", "NULL", "NULL"};
            e = new string[]{};
            f = 0;
            // Slots 0 and 1 are empty strings, which are distinct from the "NULL" text in slots 2
            // to 6.
            g = new string[]{"", "", "NULL", "NULL", "NULL", "NULL", "NULL"};
            h = new string[1];
            // Three casings of one word each take a place, so only the last slot is a null
            // reference.
            i = new string[]{"True", "true", "TRUE", null};
            j = null;
            k = new string[]{"NOTEST", "TEST"};
        }
    }

}
