/*
 * Holds one gateway's settings as public fields a through k. An internal property gives each field
 * a second name and reads and writes the field itself, so a value set through either name is seen
 * through both.
 */
namespace nsoftware.core
{
	internal class ibp41kt
	{
		public int a;

		public string b;

		public string[] c;

		public string[] d;

		/// <summary>
		/// In every table here, f equals half the length of e, whose entries alternate between name
		/// and value.
		/// </summary>
		public string[] e;

		public int f;

		public string[] g;

		public string[] h;

		public string[] i;

		public string[] j;

		/// <summary>
		/// Tables that never assign k leave it null, so readers must allow for that.
		/// </summary>
		public string[] k;

		// the same fields under the names the GatewayBase gateway classes use
		internal int GatewayId { get { return a; } set { a = value; } }
		internal string Url { get { return b; } set { b = value; } }
		internal string[] RequestFields { get { return c; } set { c = value; } }
		internal string[] ResponseFields { get { return d; } set { d = value; } }
		internal string[] ExtraFields { get { return e; } set { e = value; } }
		internal int ExtraFieldCount { get { return f; } set { f = value; } }
		internal string[] TransactionTypes { get { return g; } set { g = value; } }
		internal string[] CardTypes { get { return h; } set { h = value; } }
		internal string[] ApprovalCodes { get { return i; } set { i = value; } }
		internal string[] CvvIndicators { get { return j; } set { j = value; } }
		internal string[] TestModeValues { get { return k; } set { k = value; } }
	}
}
