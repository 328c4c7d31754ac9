/*
 * Fills an ibp41kt table for the gateway at index 3 of ibp41fq.a; its id is also 3. It gives
 * request field names, one extra pair and a j list.
 */
namespace nsoftware.core
{
	internal class ibp41b0 : ibp41kt
	{
		public ibp41b0()
			: base()
		{
			a = 3;
			b = "https://www.eProcessingNetwork.Com/cgi-bin/tdbe/transact.pl";
			c = new string[28]
			{
			"ExpMonth", "ExpYear", "CardNo", "CVV2Data", "Address", "City", "Country", "EMailAddr", "NULL", "FirstName",
			"NULL", "LastName", "Phone", "State", "Zip", "NULL", "ePNAccount", "NULL", "Total", "NULL",
			"NULL", "NULL", "ID", "CVV2Type", "NULL", "NULL", "NULL", "NULL"
			};
			// Every response slot holds "-1" instead of a field name.
			d = new string[10] { "-1", "-1", "-1", "-1", "-1", "-1", "-1", "-1", "-1", "-1" };
			// One name/value pair, so f is 1.
			e = new string[2] { "HTML", "No" };
			f = 1;
			g = new string[7] { "", "NULL", "NULL", "NULL", "NULL", "NULL", "NULL" };
			h = new string[1];
			i = new string[4] { "0", null, null, null };
			// j's four entries match the j list in ibp41la.
			j = new string[4] { "", "1", "2", "9" };
			k = null;
		}
	}
}
