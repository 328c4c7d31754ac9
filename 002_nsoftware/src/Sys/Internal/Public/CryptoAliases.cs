using System;
using nsoftware.Sys.Internal.Private;

namespace nsoftware.Sys.Internal.Public
{
	internal class ibp41f : InternalException
	{
		public ibp41f(string message) : base(message)
		{
		}
	}

	// DATA_BLOB over a managed buffer, under the names its callers use.
	internal class ibp41m : DataBlobBuffer
	{
		internal void a(int byteSize)
		{
			init(byteSize);
		}

		internal ibp41h a()
		{
			return getStruct();
		}
	}
}
