/*
 * Fills the ibp41kt table at index 6 of ibp41fq.a, with the matching id 6. It sets request names,
 * response names, two extra pairs, seven transaction codes and 18 h entries.
 */
namespace nsoftware.core
{
	internal class ibp41la : ibp41kt
	{
		public ibp41la()
			: base()
		{
			a = 6;
			b = "https://www.intellipay.net/LinkSmart/";
			c = new string[28]
			{
			"EXPDATE", "NULL", "CARDNUM", "NULL", "ADDRESS", "CITY", "COUNTRY", "EMAIL", "FAX", "NULL",
			"CUSTID", "NULL", "PHONE", "STATE", "ZIP", "INVOICE", "LOGIN", "PASSWORD", "AMOUNT", "DESCRIPTION",
			"TYPE", "METHOD", "NULL", "CV2", "NAME", "ORIGAUTHCD", "TRANSID", "NULL"
			};
			d = new string[10] { "RESPONSECODE", "DECLINEREASON", "AUTHCODE", "AVSDATA", "TRANSID", "INVOICE", "CV2RESULT", "NULL", "NULL", "NULL" };
			// Two name/value pairs, so f is 2.
			e = new string[4] { "RECEIPTFORMAT", "NamedValueList", "SENDCV2RESULT", "1" };
			f = 2;
			// g keeps seven slots even when some are NULL, so each position keeps its role.
			g = new string[7] { "NA", "AO", "NULL", "CR", "NULL", "NULL", "AI" };
			// h[0] is NULL, letter codes fill h[1] to h[6], and the list ends with "(null)" as in
			// ibp41bg.
			h = new string[18] { "NULL", "VI", "MC", "AX", "NO", "DI", "JC", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "(null)" };
			i = new string[4] { "A", "S", null, null };
			j = new string[4] { "", "1", "2", "9" };
			k = null;
		}
	}
}
