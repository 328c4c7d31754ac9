/*
 * Builds a placeholder ibp41kt table with id 0 and "(null)" in every named slot. ibp41fq.a places
 * it at index 5, so that index carries no usable field names.
 */
namespace nsoftware.core
{
	internal class ibp41ax : ibp41kt
	{
		public ibp41ax()
			: base()
		{
			a = 0;
			b = "(null)";
			c = new string[28]
			{
			"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)",
			"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)",
			"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)"
			};
			d = new string[10]
			{
			"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)"
			};
			// With e empty, f must stay 0.
			e = new string[0];
			f = 0;
			g = new string[1];
			h = new string[1];
			i = new string[4];
			j = null;
			k = null;
		}
	}
}
