using System;

namespace nsoftware.core
{
	internal class QualifiedName
	{

		public string localName;
		public string prefix;
		public string namespaceUri;
		public string qualifiedName;
		public QualifiedName(string name)
		{
			localName = name;
			prefix = "";
			namespaceUri = "";
			qualifiedName = name;
		}

		public QualifiedName(string namePrefix, string name, string uri, string fullName)
		{
			localName = name;
			prefix = namePrefix;
			namespaceUri = uri;
			qualifiedName = fullName;
		}

		public string GetFullName()
		{
			if (namespaceUri.EndsWith("/")) 
			{
				return namespaceUri + localName;
			}
			else return namespaceUri + "/" + localName;
		}

		public bool Matches(string pattern)
		{
            return TextUtil.b(qualifiedName, pattern) || TextUtil.b(localName, pattern) || TextUtil.b(pattern, GetFullName());
		}
	}
}
