/*
 * Fills the ibp41kt table at index 8 of ibp41fq.a, with id 8. Its e list is the longest here: ten
 * name/value pairs, including addresses and repeated lookup entries.
 */
namespace nsoftware.core
{
	internal class ibp41dq : ibp41kt
	{
		public ibp41dq()
			: base()
		{
			a = 8;
			b = "https://secure.paymentclearing.com/cgi-bin/rc/ord.cgi";
			c = new string[28]
			{
			"ccmo", "ccyr", "ccnum", "cvv2_number", "address", "city", "country", "email", "NULL", "first_name",
			"cust_id", "last_name", "phone", "state", "zip", "NULL", "vendor_id", "NULL", "1_cost", "NULL",
			"NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL"
			};
			d = new string[10] { "NULL", "err", "authcode", "avs_response", "xid", "NULL", "cvv2_response", "NULL", "NULL", "NULL" };
			// The name "lookup" starts four pairs, each with a different value. Any code that
			// merged pairs by name would keep one and lose three.
			e = new string[20]
			{
			"home_page", "http://www.itransact.com", "ret_addr", "https://secure.itransact.com/cgi-bin/mas/nvpairs.cgi", "ret_mode", "post", "post_back_on_error", "1", "1_qty", "1",
			"lookup", "xid", "lookup", "authcode", "lookup", "avs_response", "lookup", "cvv2_response", "1_desc", "Total"
			};
			// 20 entries give ten pairs, so f is 10.
			f = 10;
			// The first two entries are empty strings rather than NULL.
			g = new string[7] { "", "", "NULL", "NULL", "NULL", "NULL", "NULL" };
			h = new string[1];
			i = new string[4] { "0", null, null, null };
			j = null;
			k = null;
		}
	}
}
