/*
 * Assigns this gateway's constants to the inherited fields, leaving e empty and j and k null.
 */
namespace nsoftware.core
{
	internal class PlugNPayGateway : ibp41kt
	{
		public PlugNPayGateway()
		{
			a = 14;
			b = "https://pay1.plugnpay.com/payment/pnpremote.cgi";

			// c has "orderID" in two slots, 22 and 26, so both positions resolve to the same
			// string.
			c = new string[] { "card-exp", "NULL", "card-number", "card-cvv", "card-address1", "card-city", "card-prov", "email", "fax", "NULL", "NULL", "NULL", "phone", "card-state", "card-zip", "order-id", "publisher-name", "publisher-password", "card-amount", "NULL", "mode", "NULL", "orderID", "NULL", "card-name", "auth-code", "orderID", "NULL" };

			d = new string[] { "FinalStatus", "auth-msg", "auth-code", "avs-code", "orderID", "order-id", "cvvresp", "resp-code", "NULL", "MErrMsg" };

			e = new string[] { };

			f = 0;

			// g maps its first two slots to the same value, "auth".
			g = new string[] { "auth", "auth", "mark", "return", "void", "forceauth", "checkcard" };

			h = new string[1];

			i = new string[] { "success", "pending", null, null };

			j = null;
			k = null;
		}
	}
}
