/*
 * Builds a blank GatewayConfig table. It has id -1, an empty address, "(null)" in all 30 request
 * and 10 response slots, and no extra pairs.
 */
using ibp41bb = nsoftware.core.GatewayConfig;
namespace nsoftware.core
{
	internal class ibp41e9 : ibp41bb
	{
		public ibp41e9()
			: base()
		{
			a = -1;
			b = "";
			c = new string[30]
			{
			"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)",
			"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)",
			"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)"
			};
			d = new string[10]
			{
			"(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)"
			};
			// An empty e goes with f at 0.
			e = new string[0];
			f = 0;
			g = new string[1];
			h = new string[1];
			i = new string[4];
			j = null;
		}
	}
}
