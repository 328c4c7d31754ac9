/*
 * Fills the inherited fields with this gateway's constants and computes nothing. Unlike most of
 * the others, h here is an 18-entry list made mostly of card brand names and "NULL", not a
 * one-slot array.
 */
namespace nsoftware.core
{
	internal class InnovativeGateway : ibp41kt
	{
		public InnovativeGateway()
		{
			a = 20;
			b = "https://transactions.innovativegateway.com/servlet/com.gateway.aai.Aai";

			c = new string[] { "month", "year", "ccnumber", "ccidentifier1", "baddress", "bcity", "bcountry", "bemail", "bfax", "NULL", "NULL", "NULL", "bphone", "bstate", "bzip", "ordernumber", "username", "pw", "fulltotal", "NULL", "trantype", "cardtype", "NULL", "NULL", "ccname", "reference", "trans_id", "test_override_errors" };

			d = new string[] { "NULL", "error", "approval", "avs", "anatransid", "ordernumber", "cvv2_response", "NULL", "NULL", "error" };

			e = new string[] { "target_app", "WebCharge_v5.06", "response_mode", "simple", "response_fmt", "url_encoded", "upg_auth", "zxcvlkjh" };

			// e holds four name/value pairs (8 strings), so f is 4, and the two must change
			// together to keep that match.
			f = 4;

			g = new string[] { "sale", "preauth", "postauth", "credit", "void", "postauth", "NULL" };

			h = new string[] { "NULL", "visa", "mc", "amex", "discover", "diners", "jcb", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "(null)" };

			i = new string[] { "0", null, null, null };

			j = null;

			k = new string[] { "", "true" };

		}
	}
}
