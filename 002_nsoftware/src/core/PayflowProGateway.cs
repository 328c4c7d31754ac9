/*
 * Assigns this gateway's constants to the inherited fields. Unlike most others here, d lists ten
 * named entries with no "NULL" slots.
 */
namespace nsoftware.core
{
	internal class PayflowProGateway : ibp41kt
	{
		public PayflowProGateway()
		{
			a = 10;
			b = "https://payflowpro.paypal.com";

			c = new string[] { "EXPDATE", "NULL", "ACCT", "CVV2", "STREET", "CITY", "COUNTRYCODE", "EMAIL", "NULL", "FIRSTNAME", "CUSTCODE", "LASTNAME", "PHONENUM", "STATE", "ZIP", "INVNUM", "VENDOR", "PWD", "AMT", "COMMENT1", "TRXTYPE", "NULL", "REQUEST_ID", "NULL", "NULL", "AUTHCODE", "ORIGID", "NULL" };

			d = new string[] { "RESULT", "RESPMSG", "AUTHCODE", "AVSADDR", "PNREF", "AVSZIP", "CVV2MATCH", "DUPLICATE", "FRAUDCODE", "FRAUDMSG" };

			e = new string[] { "TENDER", "C", "PARTNER", "PayPal" };

			// e holds two name/value pairs, so f is 2.
			f = 2;

			// Each of g's first six slots is a single letter, and the seventh stays "NULL".
			g = new string[] { "S", "A", "D", "C", "V", "F", "NULL" };

			h = new string[1];

			i = new string[] { "0", null, null, null };

			j = null;
			k = null;
		}
	}
}
