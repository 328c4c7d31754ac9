using System;

namespace nsoftware.core
{
	/// <summary>
	/// RangeRecordReader under the name the 3-D Secure core ibp41j9 uses to read the card ranges of a
	/// CRRes: b() clears, a(core) sets the core that receives the ranges, a() tells whether an
	/// extension was seen.
	/// </summary>
	internal class ibp41hb : RangeRecordReader
	{
		public ibp41hb(object owner) : base(owner)
		{
		}

		public int b()
		{
			return Clear();
		}

		public void a(ibp41j9 target)
		{
			SetTarget(target);
		}

		public bool a()
		{
			return HasExtension();
		}
	}
}
