/*
 * Fills an ibp41kt table whose id, 4, matches its index in ibp41fq.a. The table holds request and
 * response names, two extra pairs and an 18-entry h list.
 */
namespace nsoftware.core
{
	internal class ibp41bg : ibp41kt
	{
		public ibp41bg()
			: base()
		{
			a = 4;
			b = "https://secure.gorealtime.com/authorize.exe";
			c = new string[28]
			{
			"CardMonth", "CardYear", "CardNumber", "NULL", "BuyerAdd1", "BuyerCity", "NULL", "BuyerEmail", "NULL", "NULL",
			"NULL", "NULL", "NULL", "BuyerST", "BuyerZip", "InvoiceNum", "EPP_ID", "NULL", "Amount", "NULL",
			"NULL", "CardType", "NULL", "NULL", "BuyerName", "NULL", "NULL", "NULL"
			};
			d = new string[10] { "Result", "NULL", "NULL", "NULL", "OrderNum", "InvoiceNum", "NULL", "NULL", "NULL", "NULL" };
			// Two name/value pairs, so f is 2.
			e = new string[4] { "STEP", "2", "TERSE", "1" };
			f = 2;
			g = new string[7] { "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL" };
			// h[0] is NULL and h[1] to h[4] are "1" to "4". Like ibp41la's h, the list ends with
			// "(null)".
			h = new string[18] { "NULL", "1", "2", "3", "4", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL", "(null)" };
			i = new string[4] { "0", null, null, null };
			j = null;
			k = null;
		}
	}
}
