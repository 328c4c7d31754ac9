using System;

namespace nsoftware.core.j2cs
{
	/// <summary>
	/// System helpers: clock and array copy.
	/// </summary>
	internal class ibp41o
	{
		private static readonly long EpochTicks = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).Ticks;

		// Milliseconds since 1 January 1970 (UTC).
		internal static long a() {
			return (DateTime.UtcNow.Ticks - EpochTicks) / TimeSpan.TicksPerMillisecond;
		}

		// Copies length items of one array into another.
		internal static void a(Array source, int sourceOffset, Array target, int targetOffset, int length) {
			Array.Copy(source, sourceOffset, target, targetOffset, length);
		}
	}
}
