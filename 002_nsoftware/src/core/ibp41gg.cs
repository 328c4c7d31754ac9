/*
 * Fills a GatewayConfig table with id 66 whose 30 request slots follow their own order. They start
 * with bank routing, account and account-type fields rather than card fields.
 */
using ibp41bb = nsoftware.core.GatewayConfig;
namespace nsoftware.core
{
	internal class ibp41gg : ibp41bb
	{
		public ibp41gg()
			: base()
		{
			a = 66;
			b = "https://secure.verifi.com/gw/api/transact.php";
			c = new string[30]
			{
			"checkaba", "checkaccount", "account_type", "NULL", "checkname", "NULL", "NULL", "NULL", "NULL", "NULL",
			"NULL", "address1", "city", "country", "email", "fax", "firstname", "NULL", "lastname", "phone",
			"state", "zip", "orderid", "username", "password", "amount", "orderdescription", "type", "transactionid", "NULL"
			};
			d = new string[10] { "response", "responsetext", "authcode", "avsresponse", "transactionid", "orderid", "cvvresponse", "response_code", "NULL", "NULL" };
			// Two pairs set the payment kind and account holder type, which is why f is 2.
			e = new string[4] { "payment", "check", "account_holder_type", "personal" };
			f = 2;
			// g holds just two entries, and h lists the two account types.
			g = new string[2] { "sale", "NULL" };
			h = new string[2] { "checking", "savings" };
			i = new string[4] { "1", null, null, null };
			j = null;
		}
	}
}
