using System;

namespace nsoftware.core
{
	/// <summary>
	/// IntegerCollector under the name the 3-D Secure core ibp41j9 uses.
	/// </summary>
	internal class ibp41lb : IntegerCollector
	{
		public int a(int value)
		{
			return Add(value);
		}
	}
}
