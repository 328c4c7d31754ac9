/*
 * Assigns this gateway's constants to the inherited fields. With e empty, f is 0.
 */
namespace nsoftware.core
{
	internal class UsaEpayGateway : ibp41kt
	{
		public UsaEpayGateway()
		{
			a = 13;
			b = "https://www.usaepay.com/gate.php";

			// c uses "UMcvv2" in both slot 3 and slot 23.
			c = new string[] { "UMexpir", "NULL", "UMcard", "UMcvv2", "UMstreet", "UMbillcity", "UMbillcountry", "UMcustemail", "UMfax", "UMbillfname", "UMcustid", "UMbilllname", "UMbillphone", "UMbillstate", "UMzip", "UMinvoice", "UMkey", "NULL", "UMamount", "UMdescription", "UMcommand", "NULL", "NULL", "UMcvv2", "UMname", "UMauthCode", "UMrefNum", "UMtestmode" };

			// d[5] and d[7] hold "NULL", and d[9] repeats d[1].
			d = new string[] { "UMstatus", "UMerror", "UMauthCode", "UMavsResultCode", "UMrefNum", "NULL", "UMcvv2ResultCode", "NULL", "UMerrorcode", "UMerror" };

			e = new string[] { };

			f = 0;

			g = new string[] { "sale", "authonly", "capture", "refund", "void", "postauth", "NULL" };

			h = new string[1];

			// Only i[0] is set, and the other three slots stay null.
			i = new string[] { "Approved", null, null, null };

			j = new string[] { "", "", "-2", "-9" };

			k = new string[] { "", "1" };
		}
	}
}
