/*
 * Fills an ibp41kt table with one gateway's address, field names and code lists. Its id, 9, equals
 * its index in ibp41fq.a.
 */
namespace nsoftware.core
{
	internal class ibp41ao : ibp41kt
	{
		public ibp41ao()
			: base()
		{
			a = 9;
			b = "https://secure.netbilling.com:1402/gw/sas/direct3.1";
			// Each of the 28 slots has a fixed role shared with the other tables; slot 0 holds the
			// expiry field and slot 2 the card number. NULL marks a slot this table gives no name.
			c = new string[28]
			{
			"card_expire", "NULL", "card_number", "card_cvv2", "bill_street", "bill_city", "bill_country", "cust_email", "NULL", "bill_name1",
			"NULL", "bill_name2", "cust_phone", "bill_state", "bill_zip", "purch_order", "account_id", "NULL", "amount", "description",
			"tran_type", "NULL", "trans_id", "NULL", "NULL", "force_code", "orig_id", "NULL"
			};
			d = new string[10] { "status_code", "auth_msg", "auth_code", "avs_code", "trans_id", "NULL", "cvv2_code", "reason_code2", "NULL", "NULL" };
			// e holds one name followed by its value, so f is 1.
			e = new string[2] { "pay_type", "C" };
			f = 1;
			g = new string[7] { "S", "A", "D", "R", "NULL", "C", "NULL" };
			h = new string[1];
			i = new string[4] { "1", "T", null, null };
			j = null;
			k = null;
		}
	}
}
