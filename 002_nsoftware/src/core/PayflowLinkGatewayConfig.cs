/*
 * Gives the inherited tables fixed values. There is no method besides the constructor.
 */
namespace nsoftware.core
{
    /// <summary>
    /// PayflowLinkGatewayConfig is the configuration for PayPal Payflow Link.
    /// </summary>
    /// <hidden/>
    internal class PayflowLinkGatewayConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of PayflowLinkGatewayConfig.
        /// </summary>
        public PayflowLinkGatewayConfig()
        {
            a = 41;
            b = "https://payflowlink.paypal.com";
            // Slot 0 names one expiry field and slot 1 is "NULL". This is one of the few configs
            // that fills slot 8.
            c = new string[]{"EXPDATE", "NULL", "CARDNUM", "CSC", "ADDRESS", "CITY", "COUNTRY", "EMAIL", "FAX", "NULL", "CUSTID", "NULL", "PHONE", "STATE", "ZIP", "INVOICE", "LOGIN", "PWD", "AMOUNT", "DESCRIPTION", "TYPE", "NULL", "NULL", "NULL", "NAME", "NULL", "NULL", "NULL"};
            d = new string[]{"RESULT", "RESPMSG", "AUTHCODE", "AVSDATA", "PNREF", "INVOICE", "CSCMATCH", "NULL", "NULL", "NULL"};
            // There are twelve entries, and f below is 6, half that length, as in the other
            // configs.
            e = new string[]{"MFCIsapiCommand", "Orders", "ECHODATA", "True", "ORDERFORM", "False", "SHOWCONFIRM", "False", "METHOD", "CC", "PARTNER", "PayPal"};
            f = 6;
            // Only slots 0 and 1 have codes; slots 2 to 6 are "NULL".
            g = new string[]{"S", "A", "NULL", "NULL", "NULL", "NULL", "NULL"};
            h = new string[1];
            i = new string[]{"0", null, null, null};
            j = null;
            k = null;
        }
    }

}
