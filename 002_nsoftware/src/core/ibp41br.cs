using System;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	// Shared base of the payment cores (card: ibp41hj, check: ibp41b6): the form post of ibp41gm,
	// plus the customer, the special fields and the gateway response with its parsers.
	internal class ibp41br : ibp41gm
	{
		protected internal ibp41ki agc = new ibp41ki();
		protected internal j2cs.ibp41d agd = new j2cs.ibp41d();
		protected internal byte[] age = ibp41d4.b;
		protected internal ibp41ai agf = new ibp41ai(0);
		protected internal new ibp41bw c = new ibp41bw();
		protected internal new ibp41ai f = new ibp41ai(0);
		protected internal new ibp41ai g = new ibp41ai(0);
		protected internal new string h = ibp41d4.hx;
		protected internal new XmlParser i = null;

		public ibp41br(object owner, object context) : base(owner, context)
		{
		}

		/* Customer */
		public ibp41ki al()
		{
			return agc;
		}

		public void a(ibp41ki value)
		{
			agc = value;
		}

		/* SpecialFields */
		public System.Collections.IList an()
		{
			return agd;
		}

		public void d(string name, string value)
		{
			agd.Add((object) new ibp41gz(name, value));
		}

		/* Response */
		public ibp41bw ao()
		{
			return c;
		}

		/* GatewayURL: the cores keep their own. */
		public virtual string bl()
		{
			return b1();
		}

		/* Clears the response of the last transaction. */
		public void am()
		{
			c = new ibp41bw();
			f = new ibp41ai(0);
			g = new ibp41ai(0);
			agf = new ibp41ai(0);
			i = null;
		}

		/* Parses the gateway response: the cores parse it by gateway. */
		internal virtual void bm(byte[] data)
		{
			c.aia = TextUtil.a(data);
		}

		/* Reads a raw (non-HTTP) response until the server closes the connection. */
		internal void b8()
		{
			while (co())
				c5();
		}

		/* GetResponseVar: a name of a name=value response, a position of a delimited one, or a path of an XML one. */
		public string r(string name)
		{
			int index = f.b(name);
			if (index != -1)
				return agf.b(index);
			if (i != null) {
				try {
					i.j(name);
					return i.t();
				}
				catch (LibraryException) {
					return ibp41d4.hx;
				}
			}
			try {
				return g.b(int.Parse(name));
			}
			catch (FormatException) {
				return ibp41d4.hx;
			}
		}

		protected internal override string cw(ConfigSetting setting)
		{
			if (setting.a("HashValue")) {
				if (setting.a())
					return TextUtil.a(age);
				age = TextUtil.f(setting.c());
				return ibp41d4.hx;
			}
			return base.cw(setting);
		}

		/* Sets a response field by its position in the gateway's response field table
		   (Code, Text, ApprovalCode, AVSResult, TransactionId, InvoiceNumber, CVVResult, ProcessorCode, ErrorCode, ErrorText). */
		internal void a(int field, string value)
		{
			if (value == null)
				value = ibp41d4.hx;
			switch (field) {
				case 0: c.ahy = value; break;
				case 1: c.aif = value; break;
				case 2: c.ahw = value; break;
				case 3: c.ahx = value; break;
				case 4: c.aig = value; break;
				case 5: c.aid = value; break;
				case 6: c.ahz = value; break;
				case 7: c.aie = value; break;
				case 8: c.aib = value; break;
				case 9: c.aic = value; break;
			}
		}

		private string ResponseField(int field)
		{
			switch (field) {
				case 0: return c.ahy;
				case 1: return c.aif;
				case 2: return c.ahw;
				case 3: return c.ahx;
				case 4: return c.aig;
				case 5: return c.aid;
				case 6: return c.ahz;
				case 7: return c.aie;
				case 8: return c.aib;
				case 9: return c.aic;
			}
			return ibp41d4.hx;
		}

		/* Decodes the response fields of gateways that answer URL-encoded. */
		internal void aj()
		{
			for (int field = 0; field < 10; field++) {
				string value = ResponseField(field);
				if (value != null && value.Length > 0)
					a(field, t(value));
			}
		}

		internal string t(string text)
		{
			return System.Web.HttpUtility.UrlDecode(text);
		}

		/* Parses a name=value response (pairs separated by '&' or line ends). */
		internal void a(string[] names, string text)
		{
			string[] pairs = text.Split(new char[] { '&', '\r', '\n' });
			for (int index = 0; index < pairs.Length; index++) {
				int separator = pairs[index].IndexOf('=');
				if (separator == -1)
					continue;
				string name = pairs[index].Substring(0, separator).Trim();
				string value = pairs[index].Substring(separator + 1);
				f.a(name);
				agf.a(value);
				for (int field = 0; field < names.Length && field < 10; field++) {
					if (TextUtil.b(names[field], name))
						a(field, value);
				}
			}
		}

		/* Parses a delimited response; names hold the position of each response field (-1: none). */
		internal void a(string[] names, string text, char delimiter, bool quoted)
		{
			int start = 0;
			while (start <= text.Length) {
				int end;
				string value;
				if (quoted && start < text.Length && text[start] == '"') {
					int close = text.IndexOf('"', start + 1);
					if (close == -1)
						close = text.Length;
					value = text.Substring(start + 1, close - start - 1);
					end = text.IndexOf(delimiter, Math.Min(close + 1, text.Length));
				}
				else {
					end = text.IndexOf(delimiter, start);
					value = text.Substring(start, (end == -1 ? text.Length : end) - start);
				}
				g.a(value);
				if (end == -1)
					break;
				start = end + 1;
			}
			for (int field = 0; field < names.Length && field < 10; field++) {
				int position;
				if (int.TryParse(names[field], out position) && position >= 0 && position < g.a())
					a(field, g.b(position));
			}
		}

		/* Parses an XML response; names hold the path of each response field below the prefix. */
		internal void a(string[] names, string text, string prefix)
		{
			i = new XmlParser(this, x);
			i.d(true);
			i.q(text);
			for (int field = 0; field < names.Length && field < 10; field++) {
				if (names[field] == null || names[field].Length == 0 || names[field].Equals("NULL"))
					continue;
				try {
					i.j(prefix + names[field]);
					a(field, i.t());
				}
				catch (LibraryException) {
				}
			}
		}

		/* Parses a response whose fields stand between <name> and </name> tags. */
		internal void b(string[] names, string text)
		{
			string lower = text.ToLower();
			for (int field = 0; field < names.Length && field < 10; field++) {
				if (names[field] == null || names[field].Length == 0 || names[field].Equals("NULL"))
					continue;
				string open = "<" + names[field].ToLower() + ">";
				int start = lower.IndexOf(open);
				if (start == -1)
					continue;
				start += open.Length;
				int end = lower.IndexOf("</" + names[field].ToLower() + ">", start);
				a(field, text.Substring(start, (end == -1 ? text.Length : end) - start));
			}
		}

		/* Appends <name>value</name> to a request under construction; an empty value only when writeEmpty. */
		internal void a(j2cs.ibp41a request, string name, string value, bool writeEmpty)
		{
			if (!writeEmpty && (value == null || value.Length == 0))
				return;
			request.a("<" + name + ">");
			request.a(value);
			request.a("</" + name + ">");
		}

		internal void b(j2cs.ibp41a request, string name, string value)
		{
			a(request, name, value, false);
		}

		/* Replaces every occurrence of a text. */
		internal string a(string text, string find, string replacement)
		{
			return text.Replace(find, replacement);
		}

		/* Removes the given characters. */
		internal string e(string text, string characters)
		{
			System.Text.StringBuilder result = new System.Text.StringBuilder(text.Length);
			for (int index = 0; index < text.Length; index++) {
				if (characters.IndexOf(text[index]) == -1)
					result.Append(text[index]);
			}
			return result.ToString();
		}
	}
}
