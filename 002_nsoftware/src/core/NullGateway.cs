/*
 * Sets placeholders only: a and f are 0, b and every slot of c and d are "(null)", e is empty, g,
 * h and i hold only null elements, and j and k are null.
 */
namespace nsoftware.core
{
	internal class NullGateway : ibp41kt
	{
		public NullGateway()
		{
			a = 0;
			b = "(null)";

			c = new string[] { "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)" };

			d = new string[] { "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)", "(null)" };

			e = new string[] { };

			f = 0;

			g = new string[1];

			h = new string[1];

			i = new string[4];

			j = null;
			k = null;
		}
	}
}
