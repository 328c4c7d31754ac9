using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ByteArrays
	{
		public static bool a(byte[] first, byte[] second) { return AreEqual(first, second); }

		public static bool AreEqual(byte[] first, byte[] second)
		{
			if (first == null && second == null) return true;
			if (first == null || second == null) return false;
			if (first.Length != second.Length) return false;
			for (int index = 0; index < first.Length; index++) 
			{
				if (first[index] != second[index]) return false;
			}
			return true;
		}
	}
}
