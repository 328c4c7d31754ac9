/*
 * Builds one gateway's settings by assigning fixed values to the tables inherited from ibp41kt.
 * Nothing is computed and no other method exists.
 */
namespace nsoftware.core
{
    /// <summary>
    /// EfsNetGatewayConfig is the configuration for EFSNet.
    /// </summary>
    /// <hidden/>
    internal class EfsNetGatewayConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of EfsNetGatewayConfig.
        /// </summary>
        public EfsNetGatewayConfig()
        {
            a = 36;
            b = "https://prod.dw.us.fdcnet.biz/efsnet2.dll";
            c = new string[]{"ExpirationMonth", "ExpirationYear", "AccountNumber", "CardVerificationValue", "BillingAddress", "BillingCity", "BillingCountry", "BillingEmail", "NULL", "NULL", "NULL", "NULL", "BillingPhone", "BillingState", "BillingPostalCode", "ReferenceNumber", "StoreID", "StoreKey", "TransactionAmount", "NULL", "Method", "NULL", "TransactionID", "NULL", "BillingName", "AuthorizationNumber", "OriginalTransactionID", "NULL"};
            // These response entries are plain names, not paths, but they fill the same 10 slots
            // the other configs use.
            d = new string[]{"ResponseCode", "ResultMessage", "ApprovalNumber", "AVSResponseCode", "TransactionID", "ReferenceNumber", "CVVResponseCode", "ResultCode", "NULL", "NULL"};
            e = new string[]{"ApplicationID", "IBizPay ICharge 6.0"};
            // In every config shown, f equals half the length of e: the two entries here give 1.
            f = 1;
            g = new string[]{"CreditCardCharge", "CreditCardAuthorize", "CreditCardSettle", "CreditCardRefund", "VoidTransaction", "CreditCardVoiceAuthorize", "CreditCardAddressVerify"};
            // new string[1] yields a single null element, not the 18-entry table other configs
            // assign to h.
            h = new string[1];
            i = new string[]{"0", null, null, null};
            j = null;
            k = null;
        }
    }

}
