namespace nsoftware.core
{
	internal class ibp41kt
	{
		public int a;

		public string b;

		public string[] c;

		public string[] d;

		public string[] e;

		public int f;

		public string[] g;

		public string[] h;

		public string[] i;

		public string[] j;

		public string[] k;
	}
}
