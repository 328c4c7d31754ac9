/*
 * Gives the inherited tables fixed values from the constructor, in the slot order every config
 * shares.
 */
namespace nsoftware.core
{
    /// <summary>
    /// SagePayGatewayConfig is the configuration for SagePay.
    /// </summary>
    /// <hidden/>
    internal class SagePayGatewayConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of SagePayGatewayConfig.
        /// </summary>
        public SagePayGatewayConfig()
        {
            a = 38;
            b = "https://live.sagepay.com/";
            // VPSTxID fills both slot 22 and slot 26. Slot 1 is "NULL" while slot 0 names one
            // expiry field.
            c = new string[]{"ExpiryDate", "NULL", "CardNumber", "CV2", "BillingAddress", "NULL", "NULL", "CustomerEMail", "ContactFax", "NULL", "NULL", "NULL", "ContactNumber", "NULL", "BillingPostCode", "VendorTxCode", "Vendor", "NULL", "Amount", "Description", "TxType", "CardType", "VPSTxID", "NULL", "CardHolder", "TXAuthNo", "VPSTxID", "NULL"};
            d = new string[]{"Status", "StatusDetail", "TxAuthNo", "AVSCV2", "VPSTxId", "NULL", "CV2Result", "SecurityKey", "NULL", "NULL"};
            // e has four entries, so f below is 2, half its length.
            e = new string[]{"VPSProtocol", "2.22", "Currency", "USD"};
            f = 2;
            g = new string[]{"PAYMENT", "DEFERRED", "RELEASE", "DIRECTREFUND", "ABORT", "NULL", "NULL"};
            // Index 0 is "*USR*", as in FirePayGatewayConfig, rather than "NULL".
            h = new string[]{"*USR*", "VISA", "MC", "AMEX", "NULL", "DC", "JCB", "NULL", "UKE", "SOLO", "SWITCH", "MAESTRO", "NULL", "NULL", "NULL", "NULL", "NULL", "(null)"};
            // Only the first of the four places has a value.
            i = new string[]{"OK", null, null, null};
            j = null;
            k = null;
        }
    }

}
