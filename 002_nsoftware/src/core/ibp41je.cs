using System;

namespace nsoftware.core
{
	/// <summary>
	/// XmlAttributeEntry under the name its callers use: b() value, c() name.
	/// </summary>
	internal class ibp41je : XmlAttributeEntry
	{
		public ibp41je(string attributeName, string uri, string attributePrefix, string attributeValue) : base(attributeName, uri, attributePrefix, attributeValue)
		{
		}

		public string b()
		{
			return GetValue();
		}

		public string c()
		{
			return GetName();
		}
	}
}
