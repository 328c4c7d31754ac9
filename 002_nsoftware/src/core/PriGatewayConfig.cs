/*
 * Assigns fixed values to the inherited tables. Unlike most configs, the operation slots hold full
 * addresses rather than names.
 */
namespace nsoftware.core
{
    /// <summary>
    /// PriGatewayConfig is the configuration for PRI.
    /// </summary>
    /// <hidden/>
    internal class PriGatewayConfig : ibp41kt
    {
        /// <summary>
        /// Create a new instance of PriGatewayConfig.
        /// </summary>
        public PriGatewayConfig()
        {
            a = 37;
            b = "https://webservices.primerchants.com/creditcard.asmx/CreditCardSale?";
            c = new string[]{"Expiration", "NULL", "CardNumber", "CVV2", "Address", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "ZipCode", "RefID", "MerchantID", "RegKey", "Amount", "PaymentDesc", "NULL", "NULL", "NULL", "NULL", "CardHolderName", "VoiceAuthCode", "TransID", "NULL"};
            // Every filled response entry starts with a slash.
            d = new string[]{"/Status", "/Message", "/AuthCode", "/AVSCode", "/TransID", "/RefID", "/CVV2Code", "NULL", "NULL", "NULL"};
            // e is a name followed by an empty string, which gives f the value 1.
            e = new string[]{"TrackData", ""};
            f = 1;
            // g[0] is the same address as b, and slots 1, 2 and 6 are "NULL".
            g = new string[]{"https://webservices.primerchants.com/creditcard.asmx/CreditCardSale?", "NULL", "NULL", "https://webservices.primerchants.com/creditcard.asmx/CreditCardCredit?", "https://webservices.primerchants.com/creditcard.asmx/VoidCreditCardSale?", "https://webservices.primerchants.com/creditcard.asmx/CreditCardVoiceAuthorization?", "NULL"};
            h = new string[1];
            // Two values fill the first two places, and the last two are null.
            i = new string[]{"Authorized", "Voided", null, null};
            j = null;
            k = null;
        }
    }

}
