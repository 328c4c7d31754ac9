/*
 * Fills, from the constructor, every table inherited from ibp41kt with fixed values and computes
 * nothing. The string arrays are positional: the same index carries the matching item in every
 * sibling config. Each array keeps its full length, so indexes stay aligned, and many slots hold
 * the text "NULL" instead of a name.
 */
namespace nsoftware.core
{
    /// <summary>
    /// CyberSourceGatewayConfig is the configuration for CyberSource.
    /// </summary>
    /// <hidden/>
    internal class CyberSourceGatewayConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of CyberSourceGatewayConfig.
        /// </summary>
        public CyberSourceGatewayConfig()
        {
            a = 46;
            b = "https://ics2ws.ic3.com/commerce/1.x/transactionProcessor/";
            // All 28 slots are kept. Slots 0 and 1 are the expiry month and year names, for
            // example, and slot 27 is "NULL" in every config.
            c = new string[]{"expirationMonth", "expirationYear", "accountNumber", "cvNumber", "street1", "city", "country", "email", "NULL", "first_name", "customerID", "lastName", "phoneNumber", "state", "postalCode", "merchantReferenceCode", "Username", "Password", "grandTotalAmount", "NULL", "NULL", "cardType", "NULL", "cvIndicator", "NULL", "verbalAuthCode", "pg_original_authorization_code", "NULL"};
            // Each of the 10 entries is an XPath under a SOAP envelope. Slots 8 and 9 sit under
            // Fault instead of replyMessage.
            d = new string[]{"/Envelope/Body/replyMessage/decision", "/Envelope/Body/replyMessage/reasonCode", "/Envelope/Body/replyMessage/ccAuthReply/authorizationCode", "/Envelope/Body/replyMessage/ccAuthReply/avsCode", "/Envelope/Body/replyMessage/requestID", "/Envelope/Body/replyMessage/merchantReferenceCode", "/Envelope/Body/replyMessage/ccAuthReply/cvCode", "/Envelope/Body/replyMessage/ccAuthReply/processorResponse", "/Envelope/Body/Fault/faultcode", "/Envelope/Body/Fault/faultstring"};
            e = new string[]{};
            f = 0;
            g = new string[]{"ccAuthService", "ccAuthService", "ccCaptureService", "ccCreditService", "voidService", "ccCaptureService", "NULL"};
            h = new string[]{"NULL", "001", "002", "003", "004", "005", "007", "NULL", "033", "032", "031", "024", "NULL", "035", "NULL", "NULL", "042", "(null)"};
            i = new string[]{"ACCEPT", null, null, null};
            j = new string[]{"", "1", "2", "9"};
            k = null;
        }
    }

}
