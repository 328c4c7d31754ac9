using System;

using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class XmlNamespaceEntry : System.ICloneable
	{

		private string uri;
		private string prefix;
		public XmlNamespaceEntry(string namespaceUri, string namespacePrefix)
		{
			uri = namespaceUri;
			prefix = namespacePrefix;
		}

		public string GetUri()
		{
			return uri;
		}

		public string GetPrefix()
		{
			return prefix;
		}

		public override bool Equals(object o)
		{
			if (o is string) 
			{
				string text = (string) o;
				if (text.IndexOf(":") > 0) 
				{
					return (prefix + ":" + text).Equals(prefix + ":" + uri);
				}
				else return text.Equals(uri);
			}
			else 
			{
				return base.Equals(o);
			}
		}

		public override string ToString()
		{
			ibp41a builder = new ibp41a();
			builder.a("");
			if (!prefix.Equals("xmlns")) 
			{
				builder.a(":" + prefix);
			}
			builder.a("=\"" + uri + "\"");
			return builder.b();
		}

		public override int GetHashCode()
		{
			return base.GetHashCode();
		}

		public object Clone()
		{
			return this.MemberwiseClone();
		}
	}
}
