using System;

namespace nsoftware.core
{
	internal class XmlAttributeEntry : System.ICloneable
	{
        internal string name;
		internal string namespaceUri;
		internal string prefix;
		internal string value;

		public XmlAttributeEntry(string attributeName, string uri, string attributePrefix, string attributeValue)
		{
			name = attributeName;
			namespaceUri = uri;
			prefix = attributePrefix;
			value = attributeValue;
		}

		public string GetName()
		{
			return name;
		}

		public string GetPrefix()
		{
			return prefix;
		}

		public string GetValue()
		{
			return value;
		}

		public override bool Equals(object o)
		{
			if (o is string) 
			{
				string text = (string) o;
				if (text.IndexOf(":") > 0) 
				{
					return (prefix + ":" + text).Equals(prefix + ":" + name);
				}
				else return text.Equals(name);
			}
			else if (o is XmlAttributeEntry) 
			{
				XmlAttributeEntry other = (XmlAttributeEntry) o;
				return namespaceUri.Equals(other.namespaceUri) && name.Equals(other.name);
			}
			else 
			{
				return base.Equals(o);
			}
		}

		public override string ToString()
		{
			j2cs.ibp41a builder = new j2cs.ibp41a();
			if (prefix.Length > 0) 
			{
				builder.a(prefix + ":");
			}
			char quote = value.IndexOf("\"") > 0?'\'':'"';
			builder.a(name + "=" + quote + value + quote);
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
