using System;

namespace nsoftware.core
{
	/// <summary>
	/// QualifiedName under the name the XML parser XmlParser uses: amd local name, b prefix, c namespace URI.
	/// </summary>
	internal class ibp41iu : QualifiedName
	{
		public ibp41iu(string name) : base(name)
		{
		}

		public ibp41iu(string namePrefix, string name, string uri, string fullName) : base(namePrefix, name, uri, fullName)
		{
		}

		internal string amd
		{
			get { return localName; }
		}

		internal string b
		{
			get { return prefix; }
		}

		internal string c
		{
			get { return namespaceUri; }
		}
	}
}
