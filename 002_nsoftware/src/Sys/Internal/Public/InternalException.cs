using System;
using nsoftware.Sys.Internal.Private;

namespace nsoftware.Sys.Internal.Public
{
	internal class InternalException : System.Exception
	{
		public InternalException(string message):this((System.Exception) null, message)
		{
		}
		
		public InternalException(System.Exception innerException, string message):base(message, innerException)
		{
		}
	}
}
