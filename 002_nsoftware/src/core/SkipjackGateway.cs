/*
 * Assigns this gateway's constants to the inherited fields. e is empty, so f is 0, and j and k are
 * null.
 */
namespace nsoftware.core
{
	internal class SkipjackGateway : ibp41kt
	{
		public SkipjackGateway()
		{
			a = 22;
			b = "https://www.skipjackic.com/scripts/evolvCC.dll?AuthorizeAPI";

			c = new string[] { "Month", "Year", "Accountnumber", "cvv2", "Streetaddress", "City", "Country", "Email", "Fax", "NULL", "NULL", "NULL", "Shiptophone", "State", "Zipcode", "Ordernumber", "Serialnumber", "NULL", "Transactionamount", "Comment", "", "NULL", "NULL", "NULL", "sjname", "NULL", "NULL", "NULL" };

			d = new string[] { "szIsApproved", "szAuthorizationDeclinedMessage", "AUTHCODE", "szAVSResponseCode", "szTransactionFileName", "szOrderNumber", "szCVV2ResponseCode", "szTransactionResponseCode", "szReturnCode", "NULL" };

			e = new string[] { };

			f = 0;

			// All seven entries of g are empty strings, which keeps g the same length as in the
			// other gateways.
			g = new string[] { "", "", "", "", "", "", "" };

			h = new string[1];

			i = new string[] { "1", null, null, null };

			j = null;
			k = null;
		}
	}
}
