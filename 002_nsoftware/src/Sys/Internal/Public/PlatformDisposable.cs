using System;

namespace nsoftware.Sys.Internal.Public
{

	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	internal class PlatformDisposable : System.IDisposable
	{
		~PlatformDisposable()
		{
			Dispose();
		}
		
		public virtual void Dispose()
		{
		}
		
		protected static bool isNotWindowsNT = (System.Environment.OSVersion.Platform != System.PlatformID.Win32NT);
	}
}
