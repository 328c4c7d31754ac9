using System;

namespace nsoftware.core
{
	/// <summary>
	/// XmlNamespaceEntry under the name the XML parser XmlParser uses: a() URI, b() prefix.
	/// </summary>
	internal class ibp41gs : XmlNamespaceEntry
	{
		public ibp41gs(string namespaceUri, string namespacePrefix) : base(namespaceUri, namespacePrefix)
		{
		}

		public string a()
		{
			return GetUri();
		}

		public string b()
		{
			return GetPrefix();
		}
	}
}
