using System;

namespace nsoftware.core
{
	/// <summary>
	/// XmlTreeNode under the name the XML parser XmlParser uses: a() child count, a(step, matchSelf) select,
	/// b() parent, b(child) add child, c() namespace URI, d() path, e() qualified name; fields g
	/// (attributes), amo (namespaces), h (text), i/k start/end of the opening tag, l/j start/end of the
	/// closing tag. Every node of a parsed tree is an ibp41ha, so the casts below always hold.
	/// </summary>
	internal class ibp41ha : XmlTreeNode
	{
		internal ibp41ha(ibp41ha parentNode, ibp41iu nodeName, j2cs.ibp41d attributeList, j2cs.ibp41d namespaceList, int start, int end) : base(parentNode, nodeName, attributeList, namespaceList, start, end)
		{
		}

		public int a()
		{
			return GetChildCount();
		}

		public ibp41ha a(j2cs.ibp41r step, bool matchSelf)
		{
			return (ibp41ha)Select(step, matchSelf);
		}

		public ibp41ha b()
		{
			return (ibp41ha)GetParent();
		}

		public void b(ibp41ha child)
		{
			AddChild(child);
		}

		public string c()
		{
			return GetNamespaceUri();
		}

		public string d()
		{
			return GetPath();
		}

		public string e()
		{
			return GetQualifiedName();
		}

		internal j2cs.ibp41d g
		{
			get { return attributes; }
		}

		internal j2cs.ibp41d amo
		{
			get { return namespaces; }
		}

		internal j2cs.ibp41a h
		{
			get { return text; }
		}

		internal int i
		{
			get { return startPosition; }
			set { startPosition = value; }
		}

		internal int k
		{
			get { return endPosition; }
			set { endPosition = value; }
		}

		internal int l
		{
			get { return startLength; }
			set { startLength = value; }
		}

		internal int j
		{
			get { return endLength; }
			set { endLength = value; }
		}
	}
}
