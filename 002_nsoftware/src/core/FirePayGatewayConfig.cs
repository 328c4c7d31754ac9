/*
 * Fills the inherited tables with fixed values, and each array keeps the slot order shared by
 * every config.
 */
namespace nsoftware.core
{
    /// <summary>
    /// FirePayGatewayConfig is the configuration for FirePay.
    /// </summary>
    /// <hidden/>
    internal class FirePayGatewayConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of FirePayGatewayConfig.
        /// </summary>
        public FirePayGatewayConfig()
        {
            a = 39;
            b = "https://realtime.firepay.com/servlet/DPServlet";
            // Slot 0 names a single expiry field while slot 1 is "NULL", the same pattern as other
            // configs with a one-field expiry.
            c = new string[]{"cardExp", "NULL", "cardNumber", "cvdValue", "streetAddr", "city", "country", "email", "NULL", "custName1", "customerId", "custName2", "phone", "province", "zip", "merchantTxn", "merchantId", "merchantPwd", "amount", "merchantData", "operation", "cardType", "NULL", "cvdIndicator", "NULL", "NULL", "txnNumber", "NULL"};
            d = new string[]{"status", "NULL", "authCode", "avsInfo", "txnNumber", "NULL", "cvdInfo", "NULL", "errCode", "errString"};
            e = new string[]{"clientVersion", "1.1"};
            f = 1;
            // Short codes fill slots 0 to 4 and 6, in the same order as the longer names
            // elsewhere. Slot 3, for instance, is "CR" where another config has a refund name.
            g = new string[]{"P", "A", "S", "CR", "X", "NULL", "V"};
            h = new string[]{"*USR*", "VI", "MC", "AM", "DI", "DC", "JC", "NULL", "VE", "SO", "SW", "MD", "NULL", "LA", "NULL", "NULL", "NULL", "(null)"};
            i = new string[]{"A", "SP", "C", null};
            j = new string[]{"0", "1", "2", "3"};
            k = null;
        }
    }

}
